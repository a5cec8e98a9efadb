''' <summary>
''' Records that Form1 fills while it reads a map. Form1 declares its fields of these types
''' without New and ReDims their arrays, so they are Structures.
''' </summary>
Structure metas
    ' Parallel arrays: one index picks one tag of the map's index.
    Public tag(), name(), nameoffset(), offset(), ident(), size(), fulltag() As Object
End Structure

Structure scenario
    Public offset, size As Object
End Structure

Structure sound
    Public startofsound, rawoff(), rawoffloc(), rawoffcount, rawsize As Object
    Public rawdata() As Byte
End Structure

Structure bitmap2
    Public rawoff(), rawoffloc(), rawoffcount, rawsize As Object
    Public rawdata() As Byte
End Structure

Structure model2
    Public startofmodel, startofshader As Object
    Public fixedmeta(), rawdatai(), rawdatav() As Byte
End Structure

Structure bspmain
    Public ident(), offset(), size(), magic(), listloc() As Object
    Public count As Object
End Structure

Structure mapinfo
    Public mapsize, eof, version, mapname, tagindexheader, tagoffset, tagcount, magic, tagsize, vertex, index, tagnamestart, tagnamesize As Object
End Structure
