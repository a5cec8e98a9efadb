' Adds one tag to the open map by building a new 32-byte index entry and writing a new map file.
' The click handler reads a user-chosen file and the first 28 bytes of its .datx companion. It
' builds the new entry's ID, name pointer and data pointer from the last entry in the form's
' `this` arrays and from `map.magic`. It then reads the map named in filename1 up to the end of
' its index, raises the tag count, repoints the index, and moves every existing entry's two
' pointers up by 32. Finally it writes the header and index, the new entry, then the following
' data to poo.map, advancing ProgressBar1 as it goes.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Nothing is written if the dialog is cancelled or either file is empty. The result always
    ''' goes to poo.map, resolved against the current directory, and the file in filename1.Text is
    ''' only read.
    ''' </summary>
    Private Sub MenuItem16_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem16.Click

        Dim temp, ins, neg, offset, offsethex, offset2, indexpointer, final, datcount2, answer, tagoffsetnum, tagoffsetaddnum, newtagoffsetnum, datcount, datS, datapointershort, datapointervalue, datapointerv, datapointerv2, metasize1, even2, even3, count, int1, i As Object
        Dim mapsize, mapsizenum As Long
        datcount = 0
        temp = 0
        ins = 0
        datapointershort = 0
        datS = 0
        datapointervalue = 0
        datapointerv = 0
        metasize1 = 0
        datapointerv2 = 0
        neg = 0
        metasize1 = Val(metasize.Text)
        Dim mapdirectory, mapdirectory2, pathcopy As Object
        mapdirectory = ""
        mapdirectory2 = this.tag(selectedtag)

        OpenFileDialog2.FileName = ""
        answer = OpenFileDialog2.ShowDialog
        If answer = DialogResult.Cancel Then
            Exit Sub
        End If

        mapdirectory = OpenFileDialog2.FileName
        ' Drops the last five characters of the chosen path and appends ".datx", so the header
        ' file must sit beside the chosen file and share its base name.
        pathcopy = Mid(OpenFileDialog2.FileName, 1, Len(OpenFileDialog2.FileName) - 5) & ".datx"

        mhandle2 = FreeFile()
        FileOpen(mhandle2, OpenFileDialog2.FileName, OpenMode.Binary)

        mhandlesize2 = LOF(mhandle2)

        datapointerv = mhandlesize2

        ' Sizes meta to the exact file length so one Binary-mode FileGet fills it. A zero-length
        ' file gives an empty array before the check below exits.
        ReDim meta(datapointerv - 1)

        If mhandlesize2 = 0 Then
            FileClose(mhandle2)
            MsgBox("Empty file")
            Exit Sub
        End If

        FileGet(mhandle2, meta)
        FileClose(mhandle2)

        ' ident holds the first 28 bytes of the .datx file, because FileGet reads as many bytes as
        ' the array has.
        Dim ident(27) As Byte

        mhandle3 = FreeFile()
        FileOpen(mhandle3, pathcopy, OpenMode.Binary)

        mhandlesize3 = LOF(mhandle3)


        If mhandlesize3 = 0 Then
            FileClose(mhandle3)
            MsgBox("Empty file")
            Exit Sub
        End If

        FileGet(mhandle3, ident)
        FileClose(mhandle3)

        Dim hexbytes(3), tagoffsetadd, address, tagoffset, lastident, mapagain, mapagain2 As Object


        hexbytes(0) = Hex(ident(4))
        hexbytes(1) = Hex(ident(5))
        hexbytes(2) = Hex(ident(6))
        hexbytes(3) = Hex(ident(7))

        For count = 0 To 3
            If Len(hexbytes(count)) < 2 Then
                hexbytes(count) = ("0") + hexbytes(count)
            End If
        Next

        ' Bytes 4-7 are joined as big-endian hex, so 00 00 12 34 gives "00001234", which is
        ' 0x1234. Padding each byte to two digits keeps 0x0A from shrinking to "A" and shifting
        ' the digits after it.
        tagoffsetadd = hexbytes(0) + hexbytes(1) + hexbytes(2) + hexbytes(3)
        tagoffsetaddnum = Convert.ToInt64((tagoffsetadd), 16)


        hexbytes(0) = Hex(ident(0))
        hexbytes(1) = Hex(ident(1))
        hexbytes(2) = Hex(ident(2))
        hexbytes(3) = Hex(ident(3))

        For count = 0 To 3
            If Len(hexbytes(count)) < 2 Then
                hexbytes(count) = ("0") + hexbytes(count)
            End If
        Next

        tagoffset = hexbytes(0) + hexbytes(1) + hexbytes(2) + hexbytes(3)
        tagoffsetnum = Convert.ToInt64((tagoffset), 16)
        address = Chr(ident(12)) + Chr(ident(13)) + Chr(ident(14)) + Chr(ident(15))

        ' mapsizenum is the byte length up to the end of the tag index. For example, tagoffset
        ' 4096, tagindexheader 32 and 100 tags give 4096+32+3200 = 7328. mapsize is what follows
        ' the index.
        mapsizenum = map.tagoffset + map.tagindexheader + (map.tagcount) * 32

        mapsize = map.mapsize - mapsizenum

        newtagoffsetnum = map.mapsize - this.offset(map.tagcount - 1) + this.size(map.tagcount - 1) - datapointerv - 32

        ' metafile receives the header and the full index; tagarray receives the data after the
        ' index, less 32 bytes.
        Dim metafile(mapsizenum - 1), tagarray(mapsize - 1 - 32) As Byte
        Dim copydata(31) As Byte


        ' Bytes 12-23 of the .datx header become the first 12 bytes of the new index entry.
        copydata(0) = ident(12)
        copydata(1) = ident(13)
        copydata(2) = ident(14)
        copydata(3) = ident(15)
        copydata(4) = ident(16)
        copydata(5) = ident(17)
        copydata(6) = ident(18)
        copydata(7) = ident(19)
        copydata(8) = ident(20)
        copydata(9) = ident(21)
        copydata(10) = ident(22)
        copydata(11) = ident(23)
        copydata(12) = ident(24)


        ' The new ID is the last tag's ID plus 0x10001, which raises both 16-bit halves by one.
        ' For example, "00050003" becomes "00060004", stored low byte first as 04 00 06 00.
        lastident = this.ident(map.tagcount - 1)

        Do While Len(lastident) < 8
            lastident = ("0") + lastident
        Loop
        final = Convert.ToInt64((lastident), 16) + 65537

        lastident = Hex(final)

        Do While Len(lastident) < 8
            lastident = ("0") + lastident
        Loop

        copydata(12) = Convert.ToByte(Convert.ToInt64(Mid(lastident, 7, 2), 16))
        copydata(13) = Convert.ToByte(Convert.ToInt64(Mid(lastident, 5, 2), 16))
        copydata(14) = Convert.ToByte(Convert.ToInt64(Mid(lastident, 3, 2), 16))
        copydata(15) = Convert.ToByte(Convert.ToInt64(Mid(lastident, 1, 2), 16))


        ' Pointers in an entry are stored as the value plus map.magic (parsed as hex), low byte
        ' first. The new entry reuses the last tag's name pointer and data pointer.
        offset = this.nameoffset(map.tagcount - 1) + Convert.ToInt64(map.magic, 16)
        offsethex = Hex(offset)

        Do While Len(offsethex) < 8
            offsethex = ("0") + offsethex
        Loop

        copydata(16) = Convert.ToByte(Convert.ToInt64(Mid(offsethex, 7, 2), 16))
        copydata(17) = Convert.ToByte(Convert.ToInt64(Mid(offsethex, 5, 2), 16))
        copydata(18) = Convert.ToByte(Convert.ToInt64(Mid(offsethex, 3, 2), 16))
        copydata(19) = Convert.ToByte(Convert.ToInt64(Mid(offsethex, 1, 2), 16))

        offset = this.offset(map.tagcount - 1) + Convert.ToInt64(map.magic, 16)
        offsethex = Hex(offset)

        Do While Len(offsethex) < 8
            offsethex = ("0") + offsethex
        Loop

        copydata(20) = Convert.ToByte(Convert.ToInt64(Mid(offsethex, 7, 2), 16))
        copydata(21) = Convert.ToByte(Convert.ToInt64(Mid(offsethex, 5, 2), 16))
        copydata(22) = Convert.ToByte(Convert.ToInt64(Mid(offsethex, 3, 2), 16))
        copydata(23) = Convert.ToByte(Convert.ToInt64(Mid(offsethex, 1, 2), 16))
        ' CStr(32) is parsed as hex, so byte 24 holds 0x32, which is 50.
        copydata(24) = Convert.ToByte(Convert.ToInt64(CStr(32), 16))


        mhandle3 = FreeFile()
        FileOpen(mhandle3, filename1.Text, OpenMode.Binary)

        mhandlesize3 = LOF(mhandle3)


        If mhandlesize3 = 0 Then
        End If

        ' Takes exactly mapsizenum bytes from the start of the map, so metafile ends at the last
        ' existing index entry.
        FileGet(mhandle3, metafile)
        ' The index pointer becomes magic - 32 + tagoffset + tagindexheader and is written
        ' little-endian at tagoffset.
        indexpointer = ((Convert.ToInt64(map.magic, 16)) - 32 + (map.tagoffset)) + map.tagindexheader
        offset2 = Hex(indexpointer)
        Do Until Len(offset2) >= 2
            offset2 = ("0") + offset2
        Loop

        metafile((map.tagoffset)) = Convert.ToByte(Convert.ToInt64(Mid((offset2), 7, 2), 16))
        metafile(map.tagoffset + 1) = Convert.ToByte(Convert.ToInt64(Mid((offset2), 5, 2), 16))
        metafile(map.tagoffset + 2) = Convert.ToByte(Convert.ToInt64(Mid((offset2), 3, 2), 16))
        metafile(map.tagoffset + 3) = Convert.ToByte(Convert.ToInt64(Mid((offset2), 1, 2), 16))

        ' The 16-bit tag count at tagoffset+12 goes up by one for the new entry. For example, 100
        ' tags become "0065", stored as 65 00.
        offset2 = Hex(map.tagcount + 1)

        Do Until Len(offset2) >= 4
            offset2 = ("0") + offset2
        Loop

        metafile(map.tagoffset + 12) = Convert.ToByte(Convert.ToInt64(Mid(offset2, 3, 2), 16))
        metafile(map.tagoffset + 13) = Convert.ToByte(Convert.ToInt64(Mid(offset2, 1, 2), 16))


        ' Each existing entry's two 32-bit values at +20 and +24 are raised by 32, because the new
        ' 32-byte entry is inserted ahead of the data. For example, 00 10 00 00 (0x1000) becomes
        ' 20 10 00 00.
        For i = 0 To map.tagcount - 1

            datcount2 = ((map.tagoffset + map.tagindexheader) + i * 32)

            hexbytes(0) = Hex(metafile((datcount2) + 0 + 20))
            hexbytes(1) = Hex(metafile((datcount2) + 1 + 20))
            hexbytes(2) = Hex(metafile((datcount2) + 2 + 20))
            hexbytes(3) = Hex(metafile((datcount2) + 3 + 20))

            For int1 = 0 To 3
                If Len(hexbytes(int1)) < 2 Then
                    hexbytes(int1) = ("0") + hexbytes(int1)
                End If
            Next


            ' The bytes are joined in reverse order, so the field is read as little-endian.
            even2 = Convert.ToInt64(((hexbytes(3) + hexbytes(2) + hexbytes(1) + hexbytes(0))), 16)
            even2 = even2 + 32


            mapagain = Hex(even2)
            Do While Len(mapagain) < 8
                mapagain = ("0") + mapagain
            Loop

            hexbytes(0) = Hex(metafile((datcount2) + 0 + 24))
            hexbytes(1) = Hex(metafile((datcount2) + 1 + 24))
            hexbytes(2) = Hex(metafile((datcount2) + 2 + 24))
            hexbytes(3) = Hex(metafile((datcount2) + 3 + 24))


            For int1 = 0 To 3
                If Len(hexbytes(int1)) < 2 Then
                    hexbytes(int1) = ("0") + hexbytes(int1)
                End If
            Next


            even3 = Convert.ToInt64(((hexbytes(3) + hexbytes(2) + hexbytes(1) + hexbytes(0))), 16)
            even3 = even3 + 32


            mapagain2 = Hex(even3)
            Do While Len(mapagain2) < 8
                mapagain2 = ("0") + mapagain2
            Loop


            metafile(datcount2 + 0 + 20) = Convert.ToByte(Convert.ToInt64(Mid(mapagain, 7, 2), 16))
            metafile(datcount2 + 1 + 20) = Convert.ToByte(Convert.ToInt64(Mid(mapagain, 5, 2), 16))
            metafile(datcount2 + 2 + 20) = Convert.ToByte(Convert.ToInt64(Mid(mapagain, 3, 2), 16))
            metafile(datcount2 + 3 + 20) = Convert.ToByte(Convert.ToInt64(Mid(mapagain, 1, 2), 16))

            metafile(datcount2 + 0 + 24) = Convert.ToByte(Convert.ToInt64(Mid(mapagain2, 7, 2), 16))
            metafile(datcount2 + 1 + 24) = Convert.ToByte(Convert.ToInt64(Mid(mapagain2, 5, 2), 16))
            metafile(datcount2 + 2 + 24) = Convert.ToByte(Convert.ToInt64(Mid(mapagain2, 3, 2), 16))
            metafile(datcount2 + 3 + 24) = Convert.ToByte(Convert.ToInt64(Mid(mapagain2, 1, 2), 16))
        Next

        ' The file position is 1-based, so mapsizenum+1 is the first byte after the index.
        FileGet(mhandle3, tagarray, mapsizenum + 1)
        System.Windows.Forms.Application.DoEvents()

        FileClose(mhandle3)

        ProgressBar1.Value = 25

        ' mhandle3 was closed just above, so its file number can be reused for the output.
        FileOpen(mhandle3, "poo.map", OpenMode.Binary)
        System.Windows.Forms.Application.DoEvents()
        FilePut(mhandle3, metafile)
        ProgressBar1.Value = 66
        ' The new entry is placed directly after the old last index entry, and the data begins 32
        ' bytes further on at mapsizenum+33.
        FilePut(mhandle3, copydata, CInt(mapsizenum) + 1)
        ProgressBar1.Value = 82
        FilePut(mhandle3, tagarray, CInt(mapsizenum) + 1 + 32)

        ProgressBar1.Value = 100



        FileClose(mhandle3)

    End Sub

End Class
