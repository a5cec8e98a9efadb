' Writes the edits for the selected tag back into the open map file. The click handler finds the
' tag chosen in tagtype1 and parses three 4-byte hex fields from its full description, along with
' the edited offset. It stores these in the 32-byte index entry at selectedtag in the shared
' indexentries buffer and writes that buffer to the file. It then reads the entry's name pointer
' back, writes the null-padded name there, clears the inputs and calls loadmap.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Index table of 32 bytes per tag, written back to the file as one block.
    ''' </summary>
    Dim indexentries() As Byte

#Region "Save Changes"
    Private Sub savechangesbutton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        'Setting Tags
        Dim tag12 = tagtype1.Items(tagtype1.SelectedIndex)
        Dim tag13 = tagtype2.Items(tagtype2.SelectedIndex)
        Dim tag1x = tagtype3.Items(tagtype3.SelectedIndex)
        Dim i, z, x, y, n
        Dim temp2
        Dim temp2x
        Dim temp3
        Dim temp3x
        Dim temp4x
        Dim temp7x() As Byte = New Byte(3) {}
        Dim temp73x() As Byte = New Byte(3) {}
        Dim temp1x() As Byte = New Byte(3) {}

        ' Stays 0 when no tag name matches, so the first tag's fields are used then.
        Dim tagline As Object = 0
        For i = 0 To tagcount1 - 1
            If this.tag(i) = tag12 Then
                tagline = i
                Exit For
            End If
        Next i
        ' Characters 17-24, 9-16 and 1-8 of fulltag each give four bytes, two hex digits per byte,
        ' high byte first.
        temp2 = Mid(this.fulltag(tagline), 16 + 1, 8) 'map id
        temp7x(0) = Convert.ToInt64(Mid(temp2, 1, 2), 16)
        temp7x(1) = Convert.ToInt64(Mid(temp2, 3, 2), 16)
        temp7x(2) = Convert.ToInt64(Mid(temp2, 5, 2), 16)
        temp7x(3) = Convert.ToInt64(Mid(temp2, 7, 2), 16)
        temp3 = Mid(this.fulltag(tagline), 8 + 1, 8) 'map class
        temp73x(0) = Convert.ToInt64(Mid(temp3, 1, 2), 16)
        temp73x(1) = Convert.ToInt64(Mid(temp3, 3, 2), 16)
        temp73x(2) = Convert.ToInt64(Mid(temp3, 5, 2), 16)
        temp73x(3) = Convert.ToInt64(Mid(temp3, 7, 2), 16)
        temp3x = Mid(this.fulltag(tagline), 0 + 1, 8) 'map class
        temp1x(0) = Convert.ToInt64(Mid(temp3x, 1, 2), 16)
        temp1x(1) = Convert.ToInt64(Mid(temp3x, 3, 2), 16)
        temp1x(2) = Convert.ToInt64(Mid(temp3x, 5, 2), 16)
        temp1x(3) = Convert.ToInt64(Mid(temp3x, 7, 2), 16)
        'name offset
        temp4x = Convert.ToInt64(offset.Text, 16) + mapmagic 'this is location
        temp4x = Hex(temp4x)
        Dim temp8x() As Byte = New Byte(3) {}
        ' Reads the Hex string from its end so the low byte comes first, e.g. "12345678" gives 78,
        ' 56, 34, 12; this indexing expects eight digits.
        temp8x(0) = Convert.ToInt64(Mid(temp4x, 7, 2), 16)
        temp8x(1) = Convert.ToInt64(Mid(temp4x, 5, 2), 16)
        temp8x(2) = Convert.ToInt64(Mid(temp4x, 3, 2), 16)
        temp8x(3) = Convert.ToInt64(Mid(temp4x, 1, 2), 16)

        temp2x = selectedtag
        ' Each index entry is 32 bytes at position selectedtag. Hex text is read high byte first, so the
        ' bytes go in reversed, stored little-endian.
        indexentries(temp2x * 32 + 0) = temp7x(3) 'id
        indexentries(temp2x * 32 + 1) = temp7x(2) 'id
        indexentries(temp2x * 32 + 2) = temp7x(1) 'id
        indexentries(temp2x * 32 + 3) = temp7x(0) 'id

        indexentries(temp2x * 32 + 4) = temp73x(3) 'class
        indexentries(temp2x * 32 + 5) = temp73x(2) 'class
        indexentries(temp2x * 32 + 6) = temp73x(1) 'class
        indexentries(temp2x * 32 + 7) = temp73x(0) 'class

        'copy map
        indexentries(temp2x * 32 + 8) = temp1x(3)
        indexentries(temp2x * 32 + 9) = temp1x(2)
        indexentries(temp2x * 32 + 10) = temp1x(1)
        indexentries(temp2x * 32 + 11) = temp1x(0)

        ' Bytes 20-23 take the new pointer; bytes 12-19 keep their loaded values.
        indexentries(temp2x * 32 + 20) = temp8x(0)
        indexentries(temp2x * 32 + 21) = temp8x(1)
        indexentries(temp2x * 32 + 22) = temp8x(2)
        indexentries(temp2x * 32 + 23) = temp8x(3)

        'copy to metadata

        mhandle3 = FreeFile()
        FileOpen(mhandle3, filename1.Text, OpenMode.Binary) 'add to metadata
        mhandlesize3 = LOF(mhandle3)

        ' A zero-length file holds no map, so nothing is written.
        If mhandlesize3 = 0 Then
            FileClose(mhandle3)
            MsgBox("Empty file")
            Exit Sub
        End If

        ' FilePut positions are 1-based; the whole table is rewritten, not only the changed entry.
        FilePut(mhandle3, indexentries, CInt(tagoffset) + 37)
        FileClose(mhandle3)
        Dim testingxz(3)
        ' Bytes 16-19 are read high byte first to rebuild a pointer as hex text.
        testingxz(0) = Hex(indexentries(temp2x * 32 + 19))
        testingxz(1) = Hex(indexentries(temp2x * 32 + 18))
        testingxz(2) = Hex(indexentries(temp2x * 32 + 17))
        testingxz(3) = Hex(indexentries(temp2x * 32 + 16))

        For x = 0 To 3
            ' Hex drops leading zeros, so byte 5 gives "5", padded to "05" to keep eight digits.
            If Len(testingxz(x)) < 2 Then testingxz(x) = "0" + testingxz(x)
        Next x

        Dim test29 = testingxz(0) + testingxz(1) + testingxz(2) + testingxz(3)
        ' Subtracting mapmagic undoes the pointer mapping, giving a file offset.
        Dim nameoffset = Convert.ToInt64(CStr(test29), 16) - mapmagic 'where string starts
        Dim topoff = nameoffset - map.tagnamestart 'Meta off + namex = pointer

        'Offset minus the startmeta

        z = (namebox.MaxLength) - Len(namebox.Text)
        Dim tempstring
        tempstring = namebox.Text
        For y = 1 To z
            tempstring = tempstring + Chr(0)
        Next y
        Dim namethisxz(Len(tempstring) - 1) As Byte
        For n = 1 To Len(tempstring)
            Dim tempthing
            tempthing = Val(Asc(Mid(tempstring, n, 1)))
            namethisxz(n - 1) = CType(tempthing, Byte)
        Next n
        Dim temp_data_handle As Object = FreeFile()
        FileOpen(temp_data_handle, filename1.Text, OpenMode.Binary, OpenAccess.Write, -1) 'Add To Meta
        ' Position nameoffset + 1 is 1-based, so writing starts at byte nameoffset.
        FilePut(temp_data_handle, namethisxz, CInt(nameoffset) + 1, False)
        FileClose(temp_data_handle)

        offset.Text = ""
        metasize.Text = ""
        ident.Text = ""
        namebox.Text = ""

        ' Reloads from the file so the form shows what was just written.
        loadmap()

    End Sub
#End Region

End Class
