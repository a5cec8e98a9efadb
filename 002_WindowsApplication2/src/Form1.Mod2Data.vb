' Rebuilds a model's metadata from metaload into mod2.fixedmeta, shrinking each 132-byte model
' record to 104 bytes and relocating the pointers that refer to the records. modeldata2 first
' locates the record region from reflex, reflex2 and a pointer stored in metaload. It then derives
' the byte sizes of the index and vertex data the records refer to and reads both blocks from the
' file named in filename1 into mod2.rawdatai and mod2.rawdatav. Finally it copies the header, the
' compacted records and the trailing data into fixedmeta. It rewrites the pointers in the 48-byte
' entries and at reflex(3) or reflex(4) with the same offset2 and mapmagic adjustment used to
' decode them.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' sizex is the metadata length in bytes and sizes fixedmeta; no value is returned, so results
    ''' reach callers only through mod2 and the two text boxes.
    ''' </summary>
    Function modeldata2(ByVal offset2, ByVal sizex)
        Dim endfile
        Dim endfile2
        Dim file
        Dim file2
        Dim startdata
        Dim sizefile
        Dim maxpos
        Dim postemp
        Dim metatemp
        Dim verticestemp
        Dim holdsvar
        Dim test
        Dim templong
        Dim startpos
        Dim index3base
        Dim modelsize
        Dim modeldelta
        Dim k
        Dim mod2startofshader
        Dim facecount
        Dim indexutil
        Dim startcompressed
        Dim metaflag
        Dim massivelength
        Dim metasize
        Dim holdsfinalvar
        Dim getfrommetatemp
        Dim getaddress
        Dim modelend
        Dim reflexfound
        Dim massivecount
        Dim indexmassive(5000)
        Dim vertices(5000)
        Dim indexmassive3
        Dim a, a2
        Dim l, l2
        Dim i, i2, j
        Dim temp
        Dim temp2
        Dim temp3, temp4
        Dim metastep
        Dim indexstart

        ReDim metatemp(3)
        startpos = 0
        metaflag = 0
        massivelength = 0
        metasize = sizex / 4
        startcompressed = 0
        modelend = 0
        temp3 = 0
        temp4 = 0
        l2 = 0
        a2 = 0
        metastep = 1
        holdsfinalvar = 0
        indexstart = 0
        massivelength = 0
        reflexfound = 0

        ' The first reflex entry larger than reflex2(0) picks the layout: at index 5 the record
        ' start and shader start come from reflex2(3) and reflex2(4) and reflexfound is set, at
        ' any other index from reflex2(2) and reflex2(3); if no entry qualifies neither is
        ' assigned.
        For k = 0 To reflexcount - 1
            If reflex(k) > reflex2(0) Then
                If k = 5 Then
                    modelend = reflex2(3)
                    mod2startofshader = reflex2(4)
                    reflexfound = 1
                    Exit For
                Else
                    modelend = reflex2(2)
                    mod2startofshader = reflex2(3)
                    Exit For
                End If
            End If
        Next

        holdsvar = modelend
        sizefile = 0
        ' Bytes 40..43 form a little-endian pointer read most significant first, each padded to
        ' two hex digits so the joined string parses, e.g. bytes 0D AB 34 12 give "1234AB0D".
        metatemp(0) = Hex(metaload(modelend + 43))
        metatemp(1) = Hex(metaload(modelend + 42))
        metatemp(2) = Hex(metaload(modelend + 41))
        metatemp(3) = Hex(metaload(modelend + 40))

        For i2 = 0 To 3
            If Len(metatemp(i2)) < 2 Then
                metatemp(i2) = "0" + metatemp(i2)
            End If
        Next

        verticestemp = metatemp(0) + metatemp(1) + metatemp(2) + metatemp(3)
        startpos = Convert.ToInt64(verticestemp, 16)
        ' Stored pointers carry mapmagic and offset2, which are subtracted to get a metaload
        ' index and added back when new pointers are written.
        startdata = startpos - mapmagic - offset2
        modelend = startdata
        ' holdsvar keeps the original position, so sizefile is the length of the block of 48-byte
        ' entries running from there to the first model record.
        sizefile = modelend - holdsvar


        mod2.startofmodel = modelend
        mod2.startofshader = mod2startofshader

        modeldelta = 0

        test = mod2startofshader - modelend
        ' Records are 132 bytes each and fill the gap up to the shader start, so a 660-byte gap
        ' gives 5 records.
        facecount = test / 132

        index3base = 0
        ' Everything before the first record is copied unchanged; later loops overwrite pointers
        ' inside this copied header.
        ReDim mod2.fixedmeta(sizex)
        For i = 0 To mod2.startofmodel - 1
            mod2.fixedmeta(i) = metaload(i)
        Next

        ReDim maxpos(5000)

        a = 1
        massivecount = 0
        indexutil = 0
        For i = 0 To facecount - 1
            ' Bytes 76..79 of each record hold an index-data offset, made absolute in the file by
            ' adding map.vertex and map.index.
            metatemp(0) = Hex(metaload(modelend + massivecount * 132 + 79))
            metatemp(1) = Hex(metaload(modelend + massivecount * 132 + 78))
            metatemp(2) = Hex(metaload(modelend + massivecount * 132 + 77))
            metatemp(3) = Hex(metaload(modelend + massivecount * 132 + 76))

            For i2 = 0 To 3
                If Len(metatemp(i2)) < 2 Then
                    metatemp(i2) = "0" + metatemp(i2)
                End If
            Next

            templong = metatemp(0) + metatemp(1) + metatemp(2) + metatemp(3)
            temp = Convert.ToInt64(templong, 16) + map.vertex + map.index
            indexmassive(massivecount) = temp


            massivecount = massivecount + 1

        Next


        For i = 0 To massivecount - 1
            metatemp(0) = Hex(metaload(modelend + i * 132 + 103))
            metatemp(1) = Hex(metaload(modelend + i * 132 + 102))
            metatemp(2) = Hex(metaload(modelend + i * 132 + 101))
            metatemp(3) = Hex(metaload(modelend + i * 132 + 100))

            For i2 = 0 To 3
                If Len(metatemp(i2)) < 2 Then
                    metatemp(i2) = "0" + metatemp(i2)
                End If
            Next

            templong = metatemp(0) + metatemp(1) + metatemp(2) + metatemp(3)

            ' Bytes 100..103 hold a vertex-data offset relative to map.vertex.
            temp = Convert.ToInt64(templong, 16) + map.vertex
            vertices(i) = temp

        Next i

        ReDim indexmassive3(massivecount)
        indexutil = 0
        Dim tempstring(1)

        For i = 0 To massivecount - 1
            ' Only the first record's size comes from its 16-bit count at bytes 72..73
            ' (count*2+11, so 100 gives 211); later sizes are gaps to the previous offset,
            ' positive only when later records lie earlier in the file.
            If index3base = 0 Then
                tempstring(0) = Hex(metaload(modelend + 72))
                tempstring(1) = Hex(metaload(modelend + 73))

                If Len(tempstring(0)) < 2 Then
                    tempstring(0) = "0" + tempstring(0)
                End If
                postemp = tempstring(1) + tempstring(0)
                postemp = Convert.ToInt64(postemp, 16) * 2 + 11
                index3base = 1

                maxpos(i) = postemp
                indexutil = indexutil + postemp
            Else
                modeldelta = indexmassive(i - 1) - indexmassive(i)
                maxpos(i) = modeldelta
                indexutil = indexutil + modeldelta
            End If
        Next


        ReDim mod2.rawdatai(indexutil - 1)
        file = FreeFile()
        FileOpen(file, filename1.Text, OpenMode.Binary)
        endfile = LOF(file)

        ' An empty file ends the function with only the header copied into fixedmeta.
        If endfile = 0 Then
            FileClose(file)
            MsgBox("Empty file")
            Exit Function
        End If

        ' FileGet positions are 1-based, hence the +1; the read starts at the last record's
        ' offset, the lowest, and fills indexutil bytes.
        FileGet(file, mod2.rawdatai, indexmassive(massivecount - 1) + 1)
        FileClose(file)

        index3base = 0
        modelsize = 0

        ' Vertex sizes follow the same scheme: the first record's count at bytes 88..89 times 44
        ' bytes, then the gaps between consecutive vertex offsets.
        For i = 0 To massivecount - 1
            If index3base = 0 Then
                tempstring(0) = Hex(metaload(modelend + 88))
                tempstring(1) = Hex(metaload(modelend + 89))

                If Len(tempstring(0)) < 2 Then
                    tempstring(0) = "0" + tempstring(0)
                End If
                postemp = tempstring(1) + tempstring(0)
                postemp = Convert.ToInt64(postemp, 16) * 44
                index3base = 1

                ' The first record's size goes to the last slot of indexmassive3, while each later
                ' gap goes to its own slot.
                indexmassive3(massivecount - 1) = postemp
                modelsize = modelsize + postemp
            Else
                modeldelta = vertices(i - 1) - vertices(i)
                indexmassive3(i) = modeldelta
                modelsize = modelsize + modeldelta
            End If
        Next

        ReDim mod2.rawdatav(modelsize - 1)
        file2 = FreeFile()

        FileOpen(file2, filename1.Text, OpenMode.Binary)
        endfile2 = LOF(file2)

        If endfile2 = 0 Then
            FileClose(file2)
            MsgBox("Empty file")
            Exit Function
        End If

        FileGet(file2, mod2.rawdatav, vertices(massivecount - 1) + 1)

        FileClose(file2)

        For i = 0 To massivecount - 1
            For j = 0 To 103
                ' Byte 84 of each source record is set to 5 in metaload before the copy, so every
                ' compacted record carries 5 there.
                metaload(mod2.startofmodel + i * 132 + 84) = 5
                ' Bytes 0..103 of each record are packed at a 104-byte stride, so record i moves
                ' from startofmodel+i*132 to startofmodel+i*104 and its last 28 bytes are dropped.
                mod2.fixedmeta(mod2.startofmodel + i * 104 + j) = metaload(mod2.startofmodel + i * 132 + j)
            Next
        Next

        l = 0
        ' Walks the 48-byte entries; byte 36 of each holds its record count, and l sums the counts
        ' of earlier entries to give the entry's first record index.
        For i = 0 To sizefile / 48 - 1
            If i > 0 Then
                facecount = mod2.fixedmeta(holdsvar + (i - 1) * 48 + 36)
                l = l + facecount
            End If


            ' If entry 0 owns 3 records, entry 1 gets startofmodel+312 re-encoded with offset2 and
            ' mapmagic.
            getfrommetatemp = mod2.startofmodel + l * 104 + offset2 + mapmagic
            getaddress = Hex(getfrommetatemp)
            Do While Len(getaddress) < 8
                getaddress = "0" + getaddress
            Loop
            ' Padded to eight hex digits and stored little-endian at bytes 40..43, so "1234AB0D"
            ' becomes 0D, AB, 34, 12.
            mod2.fixedmeta(holdsvar + i * 48 + 40) = CByte(Convert.ToInt64(Mid(getaddress, 7, 2), 16))
            mod2.fixedmeta(holdsvar + i * 48 + 41) = CByte(Convert.ToInt64(Mid(getaddress, 5, 2), 16))
            mod2.fixedmeta(holdsvar + i * 48 + 42) = CByte(Convert.ToInt64(Mid(getaddress, 3, 2), 16))
            mod2.fixedmeta(holdsvar + i * 48 + 43) = CByte(Convert.ToInt64(Mid(getaddress, 1, 2), 16))
        Next i


        ' temp is the end of the compacted records; temp2 is everything from the old shader start
        ' to the end of the metadata.
        temp = mod2.startofmodel + massivecount * 104
        temp2 = sizex - mod2startofshader

        ' The pointer to the data after the records sits at reflex(4) in the index-5 layout and at
        ' reflex(3) otherwise, and is redirected to temp.
        If reflexfound = 1 Then

            a = reflex(4)
            getfrommetatemp = temp + offset2 + mapmagic

            getaddress = Hex(getfrommetatemp)
            Do While Len(getaddress) < 8
                getaddress = "0" + getaddress
            Loop
            mod2.fixedmeta(a) = CByte(Convert.ToInt64(Mid(getaddress, 7, 2), 16))
            mod2.fixedmeta(a + 1) = CByte(Convert.ToInt64(Mid(getaddress, 5, 2), 16))
            mod2.fixedmeta(a + 2) = CByte(Convert.ToInt64(Mid(getaddress, 3, 2), 16))
            mod2.fixedmeta(a + 3) = CByte(Convert.ToInt64(Mid(getaddress, 1, 2), 16))

        End If
        If reflexfound = 0 Then

            a = reflex(3)
            getfrommetatemp = temp + offset2 + mapmagic

            getaddress = Hex(getfrommetatemp)
            Do While Len(getaddress) < 8
                getaddress = "0" + getaddress
            Loop
            mod2.fixedmeta(a) = CByte(Convert.ToInt64(Mid(getaddress, 7, 2), 16))
            mod2.fixedmeta(a + 1) = CByte(Convert.ToInt64(Mid(getaddress, 5, 2), 16))
            mod2.fixedmeta(a + 2) = CByte(Convert.ToInt64(Mid(getaddress, 3, 2), 16))
            mod2.fixedmeta(a + 3) = CByte(Convert.ToInt64(Mid(getaddress, 1, 2), 16))
        End If

        ' Moving the trailing data down to temp closes the 28-byte gap left by each record; the
        ' last massivecount*28 bytes of fixedmeta are not written here.
        For i = 0 To temp2 - 1
            mod2.fixedmeta(temp + i) = metaload(mod2.startofshader + i)
        Next

        ' The index and vertex byte totals are the function's only visible result.
        rawdata.Text = indexutil
        rawdata2.Text = modelsize
    End Function

End Class
