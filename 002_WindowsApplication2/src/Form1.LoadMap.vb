Imports System.IO

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ' The map's 2048-byte header, and the tag index header read from tagoffset into indexes 1 to 32.
    Dim mapheader(2047) As Byte
    ''' <summary>
    ''' The FileGet that fills this array starts at file position tagoffset, and positions count
    ''' from 1, so index k holds the byte at zero-based offset tagoffset + k - 1. Index 0 is the
    ''' byte just before the header, and index 1 is its first byte. For example, indexes 13 and 14
    ''' are header bytes 12 and 13.
    ''' </summary>
    Dim indexheader(32) As Byte
    ''' <summary>
    ''' startname1 becomes the file offset of the first index entry's name. It is the name pointer
    ''' at bytes 16 to 19 of the entries, minus the map magic, and is also stored in
    ''' map.tagnamestart.
    ''' </summary>
    Dim startname1, lastsize As Object

    ''' <summary>
    ''' Reads the file named in filename1 in stages, reopening it for each: the 2048-byte header,
    ''' the index header, the index entries, the names and the BSP records. It fills the tree, the
    ''' combo lists and the parallel this arrays by entry index. It depends on Form1_Load having
    ''' filled tagtypes, sized those arrays and set tagtypecount. loaded is set to 1 only when every
    ''' stage runs.
    ''' </summary>
    Public Function loadmap()

        'get memory ready
        ReDim bsp.ident(25)
        ' The BSP arrays have 26 slots, 0 to 25, and bsp.count indexes them, so up to 26 "sbsp"
        ' entries fit.
        ReDim bsp.offset(25)
        ReDim bsp.size(25)
        ReDim bsp.magic(25)
        ReDim bsp.listloc(25)
        ' Cleared first so that any early exit, such as an empty file, leaves loaded at 0.
        loaded = 0

        'clear everything
        Height = "340"
        id.Items.Clear()
        f5.tagtypex.Items.Clear()
        f5.tagtypex2.Items.Clear()
        tagtypex.Items.Clear()
        tagtypex2.Items.Clear()
        ListBox1.Items.Clear()
        TreeView1.Nodes.Clear()
        ' The tree must stay unsorted while loading: the class lookup and the node adds find type
        ' nodes by position, which matches tagtypes row order only until Sorted is set to True at
        ' the end.
        TreeView1.Sorted = False
        tagtype1.Items.Clear()

        'loop to insert tag names
        Dim i, df, fdg, tagsize, version1, sizeof, tempstore
        ' The bound 78 matches ReDim tagtypes(78, 1) in Form1_Load. A new type row needs this
        ' bound raised too.
        For i = 0 To 78
            fdg = tagtypes(i, 0)
            df = tagtypes(i, 1)

            ' Node text is "code - name", so its first four characters are exactly the code that
            ' the class lookup compares.
            TreeView1.Nodes.Add(fdg + " - " + df)
            tagtype1.Items.Add(fdg)
            tagtypex.Items.Add(fdg)
            f5.tagtypex.Items.Add(fdg)
        Next

        'clear
        tagtype2.Items.Clear()
        tagtype3.Items.Clear()

        bsp.count = 0
        tagcount1 = 0

        'open
        mhandle = FreeFile()
        ' FreeFile returns a file number not in use. Each stage opens, reads and closes its own
        ' handle.
        FileOpen(mhandle, filename1.Text, OpenMode.Binary)
        mhandlesize = LOF(mhandle)

        'are we empty?
        map.mapsize = mhandlesize
        ' On an empty file only the message appears: the type nodes stay in the tree with no tags
        ' under them, and loaded stays 0.
        If mhandlesize = 0 Then
            FileClose(mhandle)
            MsgBox("Empty file")
        Else

            'dim fileproperties
            FileGet(mhandle, mapheader, 1)
            FileClose(mhandle)

            'get map header information
            'get tag offset
            tagoffset = ""
            ' FileGet read from position 1, so mapheader(i) is file byte i. Bytes 16 to 19 are
            ' little-endian: each is padded to two hex digits and put in front. For example, bytes
            ' 00 40 1A 00 give "001A4000", which is &H1A4000.
            For i = 16 To 19
                fdg = Hex(mapheader(i))
                If Len(fdg) < 2 Then fdg = "0" & fdg
                tagoffset = fdg + tagoffset
            Next
            ' The trailing "&" makes Val treat the hex as a Long.
            tagoffset = Val("&H" & tagoffset & "&")

            'get tag size
            tagsize = ""
            ' Bytes 8 to 11 are decoded the same way. The result becomes map.eof, the end used to
            ' size the last tag.
            For i = 8 To 11
                fdg = Hex(mapheader(i))
                If Len(fdg) < 2 Then fdg = "0" & fdg
                tagsize = fdg + tagsize
            Next
            tagsize = Val("&H" & tagsize & "&")

            'set spacing
            map.eof = tagsize
            ' Free space shown is file length minus that end offset.
            freespace.Text = Str(map.mapsize - map.eof)

            'get version for mapchange tile
            version1 = ""
            ' Bytes 4 and 5 are joined in file order, not reversed, so bytes 05 00 give "0500".
            ' The three If tests below compare against this text.
            For i = 4 To 5
                fdg = Hex(mapheader(i))
                If Len(fdg) < 2 Then fdg = "0" & fdg
                version1 = version1 + fdg
            Next
            map.version = version1

            'get map namez
            sizeof = ""
            ' The name is at most 32 bytes, from 0x20 to 0x3F, and stops at the first zero byte. A
            ' name filling all 32 bytes is taken whole.
            For i = &H20 To &H3F
                If mapheader(i) = 0 Then Exit For
                sizeof = sizeof & Chr(mapheader(i))
            Next
            map.mapname = sizeof

            'what game is this?
            If version1 = "0500" Then
                ' tagindexheader is how many bytes of index header come before the first 32-byte
                ' entry. No line here sets it, the colour or the caption when the version matches
                ' none of the three.
                map.tagindexheader = &H24
                BackColor = Color.Silver
                Text = "Xinject - " & sizeof & " - Xbox"
            End If

            If version1 = "0700" Then
                map.tagindexheader = &H28
                BackColor = Color.Peru
                Text = "Xinject - " & sizeof & " - PC"
            End If

            If version1 = "6102" Then
                map.tagindexheader = &H28
                BackColor = Color.DodgerBlue
                Text = "Xinject - " & sizeof & " - CE"
            End If

            'get tag index information
            'open
            mhandle2 = FreeFile()
            FileOpen(mhandle2, filename1.Text, OpenMode.Binary)
            mhandlesize2 = LOF(mhandle2)

            'are we empty?
            If mhandlesize2 = 0 Then
                FileClose(mhandle2)
                MsgBox("Empty file")
            Else

                'getting tag index stuff(this is the entire bsp file in hex)
                'dim fileproperties
                FileGet(mhandle2, indexheader, tagoffset)
                FileClose(mhandle2)

                'tag count
                If Len(Hex(indexheader(13))) < 2 Then
                    ' The tag count is the 16-bit value in header bytes 12 and 13, indexes 13 and
                    ' 14, high byte first. Only the low byte needs padding. For example, 05 and 02
                    ' give "2" & "0" & "5", which is &H205, or 517 tags.
                    tagsize = Hex(indexheader(14)) & "0" & Hex(indexheader(13))
                Else
                    tagsize = Hex(indexheader(14)) & Hex(indexheader(13))
                End If
                map.tagoffset = tagoffset
                ' Each index entry is 0x20 bytes, so tagsize is the entry table length: 517 tags
                ' gives 16544 bytes, plus 4.
                tagsize = Val("&H" & tagsize & "&") * &H20
                tagcount1 = tagsize / &H20
                tagsize += &H4
                map.tagcount = tagcount1

                'get index start
                Dim ad0(3)
                ' Header bytes 0 to 3 are a little-endian pointer to the entries as seen in
                ' memory.
                ad0(0) = Hex(indexheader(4))
                ad0(1) = Hex(indexheader(3))
                ad0(2) = Hex(indexheader(2))
                ad0(3) = Hex(indexheader(1))

                'fix broken hex
                mapmagic = ""
                Dim c2
                For c2 = 0 To 3
                    If Len(ad0(c2)) < 2 Then ad0(c2) = "0" & ad0(c2)
                    mapmagic = mapmagic + ad0(c2)
                Next
                mapmagic = Convert.ToInt64(mapmagic, 16)

                ' Subtracting the entries' file offset from that pointer gives the magic.
                ' Subtracting the magic from any pointer in the index gives a file offset. For
                ' example, 0x40440028 - (0x1A4000 + 0x28) = 0x4029C000.
                mapmagic -= tagoffset + map.tagindexheader
                ' The magic is kept only as hex text. The name and data steps parse it back from
                ' map.magic and from magic1.Text.
                map.magic = Hex(mapmagic)
                magic1.Text = Hex(mapmagic)

                'create memory to store tag index table
                ReDim indexentries(tagsize)
                ' ReDim with tagsize gives tagsize + 1 bytes, indexes 0 to tagsize.
                map.tagsize = tagsize

                'open
                mhandle3 = FreeFile()
                FileOpen(mhandle3, filename1.Text, OpenMode.Binary)
                mhandlesize3 = LOF(mhandle3)

                'are we empty?
                If mhandlesize3 = 0 Then
                    FileClose(mhandle2)
                    MsgBox("Empty file")
                Else

                    'getting tag index start stuff
                    'dim fileproperties
                    FileGet(mhandle3, indexentries, tagoffset + map.tagindexheader + 1)
                    ' The read position above adds 1 to the zero-based offset, so indexentries(0)
                    ' is entry 0's first byte. indexheader, by contrast, is shifted by one.
                    FileClose(mhandle3)

                    'get index start
                    Dim a1 = 16
                    ' a1 = 16 points at entry 0's name pointer, bytes 16 to 19. These are reversed
                    ' here because they are little-endian.
                    Dim ad1(3)
                    ad1(0) = Hex(indexentries(a1 + 3))
                    ad1(1) = Hex(indexentries(a1 + 2))
                    ad1(2) = Hex(indexentries(a1 + 1))
                    ad1(3) = Hex(indexentries(a1 + 0))

                    'fix broken hex
                    Dim ty = ""
                    Dim i2
                    For i2 = 0 To 3
                        If Len(ad1(i2)) < 2 Then ad1(i2) = "0" & ad1(i2)
                        ty = ty & ad1(i2)
                    Next
                    ' The value is taken as unsigned 32 bits in an Int64, so the magic subtraction
                    ' cannot overflow.
                    startname1 = Convert.ToInt64(ty, 16)
                    startname1 -= mapmagic
                    Dim str1 = ""

                    'get vertex size
                    Dim ad3(3)
                    ' Vertex size comes from header bytes 20 to 23 (indexes 21 to 24). The index
                    ' size below comes from bytes 28 to 31 (indexes 29 to 32).
                    ad3(0) = Hex(indexheader(24))
                    ad3(1) = Hex(indexheader(23))
                    ad3(2) = Hex(indexheader(22))
                    ad3(3) = Hex(indexheader(21))

                    'fix broken hex
                    For i2 = 0 To 3
                        If Len(ad3(i2)) < 2 Then ad3(i2) = "0" & ad3(i2)
                        str1 = str1 & ad3(i2)
                    Next
                    tempstore = Convert.ToInt64(str1, 16)

                    map.vertex = tempstore
                    str1 = ""

                    'get index size
                    ad3(0) = Hex(indexheader(32))
                    ad3(1) = Hex(indexheader(31))
                    ad3(2) = Hex(indexheader(30))
                    ad3(3) = Hex(indexheader(29))

                    'fix broken hex
                    For i2 = 0 To 3
                        If Len(ad3(i2)) < 2 Then ad3(i2) = "0" & ad3(i2)
                        str1 = str1 & ad3(i2)
                    Next
                    tempstore = Convert.ToInt64(str1, 16)
                    map.index = tempstore

                    map.tagnamestart = startname1
                    map.tagnamesize = Nothing
                    Dim x2 = 0
                    Dim y = 0
                    Dim ints(tagcount1)
                    Dim fg() As Byte
                    ReDim fg(11)
                    ' This second reader stays open for the whole entry loop to seek to each tag's
                    ' name, and is closed after it.
                    Dim tr = New FileStream(filename1.Text, FileMode.Open)
                    Dim reader As New BinaryReader(tr)

                    'so we can tell where things are present
                    'doing hashes instead of tags and tag names will speed up determining tag classes
                    'start the loop
                    For ad = 0 To tagcount1 - 1
                        ' Each 32-byte entry is reversed in four-byte groups so each code reads in
                        ' natural order. fg(8) to fg(11) come from bytes 0 to 3, the entry's own
                        ' class. fg(4) to fg(7) come from bytes 4 to 7, and fg(0) to fg(3) from
                        ' bytes 8 to 11.
                        fg(0) = indexentries(ad * &H20 + &HB)
                        fg(1) = indexentries(ad * &H20 + &HA)
                        fg(2) = indexentries(ad * &H20 + &H9)
                        fg(3) = indexentries(ad * &H20 + &H8)

                        fg(4) = indexentries(ad * &H20 + &H7)
                        fg(5) = indexentries(ad * &H20 + &H6)
                        fg(6) = indexentries(ad * &H20 + &H5)
                        fg(7) = indexentries(ad * &H20 + &H4)

                        fg(8) = indexentries(ad * &H20 + &H3)
                        fg(9) = indexentries(ad * &H20 + &H2)
                        fg(10) = indexentries(ad * &H20 + &H1)
                        fg(11) = indexentries(ad * &H20 + &H0)

                        'fix broken hex
                        Dim hg(11)
                        For f = 0 To 11
                            hg(f) = Hex(fg(f))
                            If Len(hg(f)) < 2 Then hg(f) = "0" & hg(f)
                        Next

                        'convert tag hash to tag and class
                        Dim som = hg(0) + hg(1) + hg(2) + hg(3) + hg(4) + hg(5) + hg(6) + hg(7) + hg(8) + hg(9) + hg(10) + hg(11)
                        ' If no type node matches, a3 stays 0 and the tag is filed under the first
                        ' node, the "actr" row.
                        Dim tg = 0
                        Dim t10 = ""
                        Dim a3 = 0
                        Dim bf(3)
                        Dim ty1(3)

                        'add tag and tag class to treeview1
                        Dim ty2 = Chr(fg(0)) & Chr(fg(1)) & Chr(fg(2)) & Chr(fg(3))
                        ' t8 is compared against the type nodes. t5 and ty2 only feed the tagtype2
                        ' and tagtype3 lists.
                        Dim t5 = Chr(fg(4)) & Chr(fg(5)) & Chr(fg(6)) & Chr(fg(7))
                        Dim t8 = Chr(fg(8)) & Chr(fg(9)) & Chr(fg(10)) & Chr(fg(11))
                        Dim tm
                        ' A linear scan over the first tagtypecount nodes. The comparison is
                        ' exact, so case and a trailing space must match.
                        For tm = 0 To tagtypecount - 1
                            If Mid(TreeView1.Nodes.Item(tm).Text, 1, 4) = t8 Then
                                tg = 1
                                a3 = tm
                                Exit For
                            End If
                        Next

                        'add hash
                        If Val(tagtype2.FindString(t5)) < 0 Then tagtype2.Items.Add(t5)
                        ' FindString returns -1 when no item starts with the text, so each code is
                        ' added once. It is a case-insensitive prefix match.
                        If Val(tagtype3.FindString(ty2)) < 0 Then tagtype3.Items.Add(ty2)

                        'get name string
                        Dim bfc = (ad * &H20) + &H10
                        ' Bytes 16 to 19 of the entry hold the name pointer, read little-endian.
                        Dim ad10(3)
                        ad10(0) = Hex(indexentries(bfc + 3))
                        ad10(1) = Hex(indexentries(bfc + 2))
                        ad10(2) = Hex(indexentries(bfc + 1))
                        ad10(3) = Hex(indexentries(bfc + 0))

                        'fix broken hex
                        Dim ty5 = ""
                        For i2 = 0 To 3
                            If Len(ad10(i2)) < 2 Then ad10(i2) = "0" & ad10(i2)
                            ty5 = ty5 & ad10(i2)
                        Next
                        Dim ty6 = Convert.ToInt64(ty5, 16)
                        ' Subtracting the magic turns the pointer into the file offset that the
                        ' name reader seeks to.
                        ty6 -= Convert.ToInt64(map.magic, 16)
                        this.nameoffset(ad) = ty6

                        'by using name offset you can almost find all the tags correctly offset
                        'prepare for base name output
                        Dim offset = CLng(Val(Int(ty6) - Int(startname1)))
                        Dim out = ""

                        'get base name
                        reader.BaseStream.Seek(ty6, SeekOrigin.Begin)
                        ' Characters are read one byte at a time until a zero byte. ReadByte
                        ' throws EndOfStreamException if the file ends first.
                        Dim readName As Byte = reader.ReadByte
                        Do Until readName = 0
                            out = out + Chr(readName)
                            readName = reader.ReadByte
                        Loop

                        'load into treeview
                        TreeView1.Nodes.Item(a3).Nodes.Add(out)
                        ' this.tag, this.name, this.offset, this.ident, this.size and this.fulltag
                        ' all use the entry index ad, not tree position.
                        this.tag(ad) = t8
                        this.name(ad) = out

                        'grab tag offset
                        Dim bfc2 = (ad * &H20) + &H14
                        Dim ad11(3)
                        ' Bytes 20 to 23 hold the tag data pointer, little-endian.
                        ad11(0) = Hex(indexentries(bfc2 + 3))
                        ad11(1) = Hex(indexentries(bfc2 + 2))
                        ad11(2) = Hex(indexentries(bfc2 + 1))
                        ad11(3) = Hex(indexentries(bfc2 + 0))

                        'fix broken hex
                        Dim ty7 = ""
                        For i2 = 0 To 3
                            If Len(ad11(i2)) < 2 Then ad11(i2) = "0" & ad11(i2)
                            ty7 = ty7 & ad11(i2)
                        Next
                        Dim ty8 = Convert.ToInt64(ty7, 16)
                        ' The magic is re-read from magic1.Text on every entry, so the textbox
                        ' value is what converts data pointers.
                        mapmagic = Convert.ToInt64(magic1.Text, 16)
                        ty8 -= mapmagic
                        this.offset(ad) = ty8

                        'get ident for this tag
                        Dim bfc3 = (ad * &H20) + &HC
                        ' The ident bytes 12 to 15 are kept in file order, not reversed. The BSP
                        ' records later compare against this exact text.
                        Dim ad12(3)
                        ad12(0) = Hex(indexentries(bfc3))
                        ad12(1) = Hex(indexentries(bfc3 + 1))
                        ad12(2) = Hex(indexentries(bfc3 + 2))
                        ad12(3) = Hex(indexentries(bfc3 + 3))

                        'fix broken hex
                        Dim ty9 = ""
                        Dim fi As Integer
                        For fi = 0 To 3
                            If Len(ad12(fi)) < 2 Then ad12(fi) = "0" & ad12(fi)
                            ty9 = ty9 & ad12(fi)
                        Next
                        Dim ty10 = Convert.ToInt64(ty9, 16)
                        Dim ty11 = Hex(ty10)
                        ' Hex drops leading zeros, so the text is padded back to 8 digits. For
                        ' example, bytes 00 00 7F E1 give "7FE1", which becomes "00007FE1" again.
                        Do While Len(ty11) < 8
                            ty11 = "0" & ty11
                        Loop
                        this.ident(ad) = ty11
                        ' Idents are added in entry order, so the id item at index ad belongs to
                        ' entry ad.
                        id.Items.Add(this.ident(ad))

                        'get size for this tag!
                        If ad <> tagcount1 - 1 Then
                            ' 20 + &H20 reaches bytes 20 to 23 of the next entry, its data
                            ' pointer. A tag's size is the next tag's file offset minus its own:
                            ' 0x1A6400 - 0x1A6000 gives 0x400.
                            Dim bfc4 = ((ad * &H20) + 20) + &H20
                            Dim ad13(3)
                            ad13(0) = Hex(indexentries(bfc4 + 3))
                            ad13(1) = Hex(indexentries(bfc4 + 2))
                            ad13(2) = Hex(indexentries(bfc4 + 1))
                            ad13(3) = Hex(indexentries(bfc4))

                            Dim ty12 = ""
                            For i2 = 0 To 3
                                If Len(ad13(i2)) < 2 Then ad13(i2) = "0" & ad13(i2)
                                ty12 = ty12 & ad13(i2)
                            Next
                            Dim ty13 = Convert.ToInt64(ty12, 16)
                            ty13 -= mapmagic
                            ty13 -= ty8
                            this.size(ad) = ty13
                        Else
                            ' The last entry has no successor, so it runs to map.eof from header
                            ' bytes 8 to 11.
                            this.size(ad) = map.eof - ty8
                        End If

                        'big giant hash for all tags
                        this.fulltag(ad) = som

                        'remember bsp tags
                        If t8 = "sbsp" Then
                            ' The entry index and ident of each BSP are kept so the records read
                            ' from the scenario can be matched back to them.
                            bsp.listloc(bsp.count) = ad
                            bsp.ident(bsp.count) = this.ident(ad)
                            bsp.count += 1
                        End If

                        'remember scenario tag
                        If t8 = "scnr" Then
                            ' Where several "scnr" entries exist, the last one's offset and size
                            ' are used below.
                            scnr.offset = this.offset(ad)
                            scnr.size = this.size(ad)
                        End If
                    Next

                    ' Closing the reader before the stream is enough, since the reader owns it.
                    reader.Close()
                    tr.Close()

                    'loading bsp data
                    'figure out taglen for broken tags
                    For i = 0 To map.tagcount - 1
                        If this.size(i) < 0 Then
                            this.size(i) = this.offset(i + 3) - this.offset(i) - this.size(i + 2)
                        End If
                    Next

                    'get tag index stuff(this is the entire bsp file in hex)
                    Dim tempbsp() As Byte
                    ' Holds bsp.count 32-byte records. With no BSPs this is an empty array, and
                    ' the record loop does not run.
                    ReDim tempbsp(bsp.count * &H20 - 1)

                    'open
                    mhandle2 = FreeFile()
                    FileOpen(mhandle2, filename1.Text, OpenMode.Binary)
                    mhandlesize2 = LOF(mhandle2)

                    'are we empty?
                    If mhandlesize2 = 0 Then
                        FileClose(mhandle2)
                        MsgBox("Empty file")
                    Else

                        'get bsp size
                        'dim fileproperties
                        FileGet(mhandle2, tempbsp, scnr.offset + (scnr.size - (bsp.count * &H20)) + 1)
                        ' The BSP records are the last bsp.count * 0x20 bytes of the scenario
                        ' data. For example, offset 0x200000, size 0x5000 and 2 BSPs give
                        ' 0x204FC0, plus 1 for the position.
                        FileClose(mhandle2)

                        'loop
                        For i = 0 To bsp.count - 1
                            Dim u5(3)
                            Dim u6 = -1

                            'get bsp hash
                            u5(0) = Hex(tempbsp(i * &H20 + &H1C))
                            ' Bytes 28 to 31 are kept in file order so the text compares directly
                            ' with this.ident.
                            u5(1) = Hex(tempbsp(i * &H20 + &H1D))
                            u5(2) = Hex(tempbsp(i * &H20 + &H1E))
                            u5(3) = Hex(tempbsp(i * &H20 + &H1F))

                            'fix broken hex
                            For i2 = 0 To 3
                                If Len(u5(i2)) < 2 Then u5(i2) = "0" & u5(i2)
                            Next

                            'get bsp tag
                            Dim u4 = u5(0) & u5(1) & u5(2) & u5(3)
                            For i2 = 0 To bsp.count - 1
                                ' If several idents matched, the last one would win.
                                If bsp.ident(i2) = u4 Then u6 = i2
                            Next
                            ' A record whose hash names no BSP of this map is skipped.
                            If u6 < 0 Then Continue For
                            ' Bytes 0 to 3 are the BSP's file offset, little-endian and used
                            ' without subtracting the magic.
                            u5(0) = Hex(tempbsp(i * &H20 + &H3))
                            u5(1) = Hex(tempbsp(i * &H20 + &H2))
                            u5(2) = Hex(tempbsp(i * &H20 + &H1))
                            u5(3) = Hex(tempbsp(i * &H20 + &H0))

                            'fix broken hex
                            For i2 = 0 To 3
                                If Len(u5(i2)) < 2 Then u5(i2) = "0" & u5(i2)
                            Next

                            'get bsp real offset
                            Dim u3 = u5(0) & u5(1) & u5(2) & u5(3)
                            bsp.offset(u6) = Convert.ToInt64(u3, 16)
                            ' This replaces the offset computed from the index entry for that
                            ' "sbsp" tag.
                            this.offset(bsp.listloc(u6)) = bsp.offset(u6)

                            'get tag size
                            u5(0) = Hex(tempbsp(i * &H20 + &H7))
                            ' Bytes 4 to 7 give the BSP size, which likewise replaces the size
                            ' computed from the index.
                            u5(1) = Hex(tempbsp(i * &H20 + &H6))
                            u5(2) = Hex(tempbsp(i * &H20 + &H5))
                            u5(3) = Hex(tempbsp(i * &H20 + &H4))

                            'fix broken hex
                            For i2 = 0 To 3
                                If Len(u5(i2)) < 2 Then u5(i2) = "0" & u5(i2)
                            Next
                            u3 = u5(0) & u5(1) & u5(2) & u5(3)

                            'get bsp size
                            bsp.size(u6) = Convert.ToInt64(u3, 16)
                            this.size(bsp.listloc(u6)) = bsp.size(u6)

                            'get tag magic
                            u5(0) = Hex(tempbsp(i * &H20 + &HB))
                            ' Bytes 8 to 11 are kept per BSP as bsp.magic, separate from the map
                            ' magic.
                            u5(1) = Hex(tempbsp(i * &H20 + &HA))
                            u5(2) = Hex(tempbsp(i * &H20 + &H9))
                            u5(3) = Hex(tempbsp(i * &H20 + &H8))

                            'fix broken hex
                            For i2 = 0 To 3
                                If Len(u5(i2)) < 2 Then u5(i2) = "0" & u5(i2)
                            Next
                            u3 = u5(0) & u5(1) & u5(2) & u5(3)

                            'get bsp magic
                            bsp.magic(u6) = Convert.ToInt64(u3, 16)
                        Next
                        ' Sorting happens only after every add by position is done. From here on,
                        ' node order no longer follows tagtypes rows.
                        TreeView1.Sorted = True
                        ' Reached only after every stage has read a non-empty file.
                        loaded = 1
                    End If
                End If
            End If
        End If
    End Function
End Class
