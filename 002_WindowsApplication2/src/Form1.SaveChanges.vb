' Edits one 32-byte entry of the tag table held in indexentries and saves it to the map file. The
' entry gets three four-character type codes and a name pointer. The whole table is then written
' back, and a new zero-padded name goes to the file position that the entry's bytes 16 to 19 point
' to. Finally loadmap is called so the form shows the changed file.
Imports System.IO
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes the selected tag types and the typed name offset into entry selectedtag of the tag table,
    ''' then writes the padded name at the address held in that entry.
    ''' </summary>
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        Dim temname() As Byte
        Dim tagnameoffset, temnew As Object
        Dim count = 0

        Dim temptagtype1, temptagtype2, temptagtype3
        ' SelectedIndex must be valid, and each item needs at least four characters for the Mid
        ' calls below to return a character.
        temptagtype1 = tagtype1.Items(tagtype1.SelectedIndex)
        temptagtype2 = tagtype2.Items(tagtype2.SelectedIndex)
        temptagtype3 = tagtype3.Items(tagtype3.SelectedIndex)

        Dim confirm1, confirm2, confirm3
        confirm1 = Mid(Me.this.fulltag(count), 17, 8)
        Dim conf1(3) As Byte
        ' Each byte is the character code of one of the first four characters of the type name.
        conf1(0) = Val(Asc(Mid(temptagtype1, 1, 1)))
        conf1(1) = Val(Asc(Mid(temptagtype1, 2, 1)))
        conf1(2) = Val(Asc(Mid(temptagtype1, 3, 1)))
        conf1(3) = Val(Asc(Mid(temptagtype1, 4, 1)))

        confirm2 = Mid(Me.this.fulltag(count), 9, 8)
        Dim conf2(3) As Byte
        conf2(0) = Val(Asc(Mid(temptagtype2, 1, 1)))
        conf2(1) = Val(Asc(Mid(temptagtype2, 2, 1)))
        conf2(2) = Val(Asc(Mid(temptagtype2, 3, 1)))
        conf2(3) = Val(Asc(Mid(temptagtype2, 4, 1)))

        confirm3 = Mid(Me.this.fulltag(count), 1, 8)
        Dim conf3(3) As Byte
        conf3(0) = Val(Asc(Mid(temptagtype3, 1, 1)))
        conf3(1) = Val(Asc(Mid(temptagtype3, 2, 1)))
        conf3(2) = Val(Asc(Mid(temptagtype3, 3, 1)))
        conf3(3) = Val(Asc(Mid(temptagtype3, 4, 1)))

        ' The typed hex offset is shifted by mapmagic so the stored value is in the map's address
        ' space rather than a file position.
        tagnameoffset = Convert.ToInt64(offset.Text, 16) + mapmagic

        tagnameoffset = Hex(tagnameoffset)
        Dim tagnameoffset4(3) As Byte
        ' This split expects Hex to give exactly eight digits. The least significant pair goes
        ' first: &H12345678 gives 78, 56, 34, 12.
        tagnameoffset4(0) = Convert.ToInt64(Mid(tagnameoffset, 7, 2), 16)
        tagnameoffset4(1) = Convert.ToInt64(Mid(tagnameoffset, 5, 2), 16)
        tagnameoffset4(2) = Convert.ToInt64(Mid(tagnameoffset, 3, 2), 16)
        tagnameoffset4(3) = Convert.ToInt64(Mid(tagnameoffset, 1, 2), 16)


        temnew = selectedtag

        ' Each entry starts at selectedtag * 32. Writing conf(3) first reverses the characters, so
        ' "abcd" is stored as d, c, b, a.
        indexentries(((temnew * 32) + 0)) = conf1(3)
        indexentries(((temnew * 32) + 1)) = conf1(2)
        indexentries(((temnew * 32) + 2)) = conf1(1)
        indexentries(((temnew * 32) + 3)) = conf1(0)

        indexentries(((temnew * 32) + 4)) = conf2(3)
        indexentries(((temnew * 32) + 5)) = conf2(2)
        indexentries(((temnew * 32) + 6)) = conf2(1)
        indexentries(((temnew * 32) + 7)) = conf2(0)

        indexentries(((temnew * 32) + 8)) = conf3(3)
        indexentries(((temnew * 32) + 9)) = conf3(2)
        indexentries(((temnew * 32) + 10)) = conf3(1)
        indexentries(((temnew * 32) + 11)) = conf3(0)

        ' Bytes 20 to 23 take the name pointer in little-endian order.
        indexentries(((temnew * 32) + 20)) = tagnameoffset4(0)
        indexentries(((temnew * 32) + 21)) = tagnameoffset4(1)
        indexentries(((temnew * 32) + 22)) = tagnameoffset4(2)
        indexentries(((temnew * 32) + 23)) = tagnameoffset4(3)

        mhandle3 = FreeFile()

        FileOpen(mhandle3, filename1.Text, OpenMode.Binary)
        mhandlesize3 = LOF(mhandle3)
        ' With a zero-length file, the code shows a message and returns before any write.
        If mhandlesize3 = 0 Then
            FileClose(mhandle2)
            FileClose(mhandle3)
            MsgBox("Empty file")
            Exit Sub
        End If


        ' FilePut positions start at 1, so the table starts at byte tagoffset + 36 in zero-based
        ' terms. The whole array is written, not only the edited entry.
        FilePut(mhandle3, indexentries, CInt(tagoffset) + 37)
        FileClose(mhandle3)

        Dim metainfo(3)
        ' Byte 19 is the most significant, so bytes 78, 56, 34, 12 at offsets 16 to 19 read back
        ' as "12345678".
        metainfo(0) = Hex(indexentries(((temnew * 32) + 19))) 'To the end of the tag
        metainfo(1) = Hex(indexentries(((temnew * 32) + 18)))
        metainfo(2) = Hex(indexentries(((temnew * 32) + 17)))
        metainfo(3) = Hex(indexentries(((temnew * 32) + 16)))

        Dim newtagoffset, newtagoffset2, newtagoffset3
        For count = 0 To 3
            ' Hex drops leading zeros, so single digits are padded, for example 5 becomes "05", to
            ' keep each byte at two hex digits.
            If Len(metainfo(count)) < 2 Then metainfo(count) = "0" & metainfo(count)
        Next
        newtagoffset = (metainfo(0) & metainfo(1) & metainfo(2) & metainfo(3))
        ' Subtracting mapmagic undoes the address shift and gives a file position.
        newtagoffset2 = Convert.ToInt64(newtagoffset, 16) - mapmagic
        newtagoffset3 = (newtagoffset2 - map.tagnamestart)

        Dim templen
        ' The name is filled with Chr(0) up to MaxLength, so any longer old name is blanked.
        templen = namebox.MaxLength - Len(namebox.Text)
        Dim paddedstring = namebox.Text

        Dim ibyte, tempbyte

        For ibyte = 1 To templen
            paddedstring = paddedstring & Chr(0)
        Next

        ReDim temname(Len(paddedstring) - 1)
        For ibyte = 1 To Len(paddedstring)
            tempbyte = Val(Asc(Mid(paddedstring, ibyte, 1))) 'Convert character to value
            temname(ibyte - 1) = tempbyte
        Next

        Dim temnamehandle As Integer

        temnamehandle = FreeFile()
        FileOpen(temnamehandle, filename1.Text, OpenMode.Binary, OpenAccess.Write)
        ' The name is written 1-based at the derived position, and the file is opened write-only.
        FilePut(temnamehandle, temname, CInt(newtagoffset2) + 1)
        FileClose(temnamehandle)

        offset.Text = ""
        metasize.Text = ""
        ident.Text = ""
        namebox.Text = ""

        ' The edit fields are cleared, and the map is reloaded so the form reflects the saved
        ' bytes.
        loadmap()
    End Sub

    ''' <summary>
    ''' Holds the FreeFile number used for the table write; it is closed right after that write.
    ''' </summary>
    Private mhandle3 As Integer
    Private mhandlesize3 As Object

End Class
