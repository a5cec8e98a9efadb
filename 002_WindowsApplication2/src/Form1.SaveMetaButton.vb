' Saves the selected meta to a file and, when the recursive box is checked, every meta it links
' to, each file named "(tag) - name" with backslashes turned into dots. Button3_Click reads the
' hex offset and the size from the form, picks a save mode code from the tag type and map version,
' and passes them to savemeta. Linked metas are found pass by pass: each queued entry is scanned,
' the 4-byte ident at each dependency's offset +12 is matched against this.ident, and matches not
' yet queued are saved and queued. dependxcounter is an older scan that flags each 4-byte word
' that reads as a known tag type and looks up the ident that follows it.
Imports System.BitConverter
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.FileIO

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Offsets into metaload of the words that dependxcounter finds; dependxcount is the next free
    ''' slot.
    ''' </summary>
    Dim dependx() As Object
    Dim dependxcount As Object
    ''' <summary>
    ''' Button3_Click reads this as the number of depend entries to walk for the meta just scanned.
    ''' </summary>
    Dim dependcount As Object

    ''' <summary>
    ''' Index into the this.tag, this.name and related tables for the meta picked on the form.
    ''' </summary>
    Dim selectedtag As Object
    ''' <summary>
    ''' Upper bound for the ident searches; indexes 0 to tagcount1-1 are compared.
    ''' </summary>
    Dim tagcount1 As Object

    Friend WithEvents recursive As System.Windows.Forms.CheckBox

    'Button from within program to save data from one meta
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        ' An empty offset box means nothing is selected, so only the message at the end is shown.
        If Len(offset.Text) > 0 Then
            Dim op As Object
            op = ""
            Dim size = Val(metasize.Text)

            Dim offs As Object
            ' Parsed as hex, so "1A2B" gives 6699; text that is not hex throws a FormatException.
            offs = Convert.ToInt64(offset.Text, 16)
            Dim ids As Object
            ids = ident.Text
            Dim k As Object
            k = 0

            Dim taginst As Object
            taginst = this.tag(selectedtag)


            Dim l As Object
            Dim aretags As Object
            Dim recursiv As Object
            Dim tagno As Object
            Dim ids2 As Object
            Dim tagnoname As Object
            Dim tagnooffset As Object
            Dim tagnoident As Object
            Dim size2 As Object
            Dim tagnoinst As Object
            Dim linkedname As Object
            Dim filename As Object
            Dim tagnofilename As Object
            Dim searchforward As Object
            Dim dependindex As Object
            recursiv = 0
            If recursive.Checked = True Then
                recursiv = 1
            End If
            aretags = 0

            ' Save mode codes for savemeta: 1 to 3 only on version "0500" maps, 5 only on "6102",
            ' and 4 and 6 on any version. Each tag matches at most one test, so the order does not
            ' matter.
            If map.version = "0500" And taginst = "snd!" Then
                aretags = 1
            End If
            If map.version = "0500" And taginst = "bitm" Then
                aretags = 2
            End If
            If map.version = "0500" And taginst = "mode" Then
                aretags = 3
            End If
            If taginst = "sbsp" Then
                aretags = 4
            End If
            If map.version = "6102" And taginst = "mod2" Then
                aretags = 5
            End If
            If taginst = "weap" Then
                aretags = 6
            End If
            If taginst = "bipd" Then
                aretags = 6
            End If
            If taginst = "vehi" Then
                aretags = 6
            End If

            filename = this.name(selectedtag)


            ' Positions 1 to Len-1 are checked, so "a\b\c" becomes "a.b.c", but a backslash as the
            ' very last character stays.
            For searchforward = 1 To Len(filename) - 1
                If Mid(filename, searchforward, 1) = "\" Then
                    Mid(filename, searchforward, 1) = "."
                End If
            Next searchforward
            filename = "(" + taginst + ") - " + filename

            SaveFileDialog1.FileName = filename
            ' Cancelling leaves before the cursor changes or anything is written.
            If SaveFileDialog1.ShowDialog = Windows.Forms.DialogResult.Cancel Then
                Exit Sub
            End If
            op = SaveFileDialog1.FileName

            Cursor = Cursors.WaitCursor
            'Saves main tag (the one you selected)
            savemeta(offs, size, aretags, op, ids)
            If recursiv = 1 Then
                ' Room for 501 entries: the selected meta in slot 0 and up to 500 linked metas.
                Dim dependsize(500) '501 elements
                Dim dependoffset(500)
                Dim current As Object
                Dim linkedsize As Object
                Dim scanned As Object = 0
                current = 0
                ' Slot 0 is seeded with the selected meta so the first pass scans its references.
                dependoffset(0) = offs
                dependsize(0) = size
                Do
                    ' For bounds are fixed when the pass starts, so each pass scans the entries
                    ' that the pass before added, up to index current.
                    For l = scanned To current
                        offs = dependoffset(l)
                        linkedsize = dependsize(l)
                        'scans dependant tags
                        metaloader(offs, linkedsize)
                        checkreflexives(offs, linkedsize)
                        checkdepend(linkedsize)
                        checkloneids(linkedsize)
                        ListBox1.Items.Clear()
                        checkdepend(linkedsize)

                        'adds up all dependant tag sizes and tagids
                        For dependindex = 0 To dependcount - 1
                            Dim part(3) As Byte
                            Dim parthex(3)
                            Dim partm
                            ' The four bytes at offset +12 of a dependency entry hold the ident of
                            ' the linked meta.
                            part(0) = metaload(depend(dependindex) + 12)
                            part(1) = metaload(depend(dependindex) + 13)
                            part(2) = metaload(depend(dependindex) + 14)
                            part(3) = metaload(depend(dependindex) + 15)
                            parthex(0) = Hex(part(0))
                            parthex(1) = Hex(part(1))
                            parthex(2) = Hex(part(2))
                            parthex(3) = Hex(part(3))
                            Dim pair
                            For pair = 0 To 3
                                ' Hex drops leading zeros, so a byte of 5 gives "5" and is padded
                                ' to "05". Bytes E1 7A 00 05 thus give "E17A0005", in stored byte
                                ' order, ready for comparison with this.ident.
                                If Len(parthex(pair)) < 2 Then parthex(pair) = "0" + parthex(pair)
                            Next pair
                            partm = parthex(0) + parthex(1) + parthex(2) + parthex(3)

                            k = -1
                            For tagno = 0 To tagcount1 - 1
                                ids2 = Me.this.ident(tagno)
                                If ids2 = partm Then
                                    k = tagno
                                    Exit For
                                End If
                            Next tagno
                            ' k stays -1 when no ident matches. An item already listed is not
                            ' saved or scanned again.
                            If k >= 0 AndAlso Array.IndexOf(dependoffset, Me.this.offset(k), 0, CInt(current) + 1) < 0 Then
                                tagnoinst = Me.this.tag(k)
                                tagnoname = Me.this.name(k)
                                tagnooffset = Me.this.offset(k)
                                tagnoident = Me.this.ident(k)
                                size2 = Me.this.size(k)
                                ' Example: tag "bitm" with name "ui\hud\icon" and the main file in
                                ' C:\out gives C:\out\(bitm) - ui.hud.icon.
                                linkedname = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(op), "(" & tagnoinst & ") - " & Replace(tagnoname, "\", "."))
                                ' No dialog is shown for linked items; they go in the chosen folder,
                                ' named as the selected item is, and the name is read straight back.
                                SaveFileDialog1.FileName = linkedname
                                tagnofilename = SaveFileDialog1.FileName
                                ' Linked metas get only codes 1 to 3, with no map version test;
                                ' any other tag type is saved with 0.
                                aretags = 0
                                If tagnoinst = "snd!" Then
                                    aretags = 1
                                End If
                                If tagnoinst = "bitm" Then
                                    aretags = 2
                                End If
                                If tagnoinst = "mode" Then
                                    aretags = 3
                                End If
                                savemeta(tagnooffset, size2, aretags, tagnofilename, tagnoident)
                                'adds up a list of all the dependant tags' offsets and sizes for main meta looping
                                dependsize(current + 1) = size2
                                dependoffset(current + 1) = tagnooffset

                                current = current + 1

                            End If

                        Next dependindex
                    Next l
                    ' After the For ends, l is one past the bound it started with. If the pass
                    ' from 0 to 0 added two metas, current is 2 and scanned is 1, so the next pass
                    ' covers 1 to 2. When a pass adds nothing, scanned becomes current+1 and the
                    ' loop stops.
                    scanned = l
                Loop While scanned <= current

            End If
            MsgBox("Done")


            Cursor = Cursors.Default
        Else
            MsgBox("Pick something to save.")
        End If

    End Sub
    'Old function to scan for every possible dependancy (pre refinement)
    Public Function dependxcounter()
        ' Counting restarts at zero on each call, so earlier dependx entries are overwritten from
        ' slot 0.
        dependxcount = 0
        Dim part(3)
        Dim partm
        Dim checkdependxcount
        Dim checkdependx
        Dim checkdependfinal

        ' Division here gives a fraction, so a size of 10 gives an end of 1.5 and only words 0 and
        ' 4 are scanned; a partial word at the end is skipped.
        For checkdependx = 0 To Val(metasize.Text) / 4 - 1
            part(0) = Chr(metaload(checkdependx * 4))
            part(1) = Chr(metaload(checkdependx * 4 + 1))
            part(2) = Chr(metaload(checkdependx * 4 + 2))
            part(3) = Chr(metaload(checkdependx * 4 + 3))
            ' The four bytes are joined in reverse order, so the stored bytes p, a, e, w give
            ' "weap". FindString then looks for a tagtype1 item that starts with it.
            partm = part(3) + part(2) + part(1) + part(0)
            If tagtype1.FindString(partm) >= 0 Then
                dependx(dependxcount) = checkdependx * 4

                Dim part2(3)
                Dim partm2

                part2(0) = Hex(metaload(checkdependx * 4 + 12))
                part2(1) = Hex(metaload(checkdependx * 4 + 13))
                part2(2) = Hex(metaload(checkdependx * 4 + 14))
                part2(3) = Hex(metaload(checkdependx * 4 + 15))

                Dim pair
                For pair = 0 To 3
                    If Len(part2(pair)) < 2 Then part2(pair) = "0" + part2(pair)
                Next pair
                partm2 = part2(0) + part2(1) + part2(2) + part2(3)
                Dim checkdepend2
                checkdepend2 = 0

                ' An all-ones ident marks a reference that points at nothing.
                If partm2 = "FFFFFFFF" Then
                    checkdepend2 = -1

                Else

                    ' No Exit For here, so when several tags share an ident the last match wins.
                    For checkdependfinal = 0 To tagcount1 - 1
                        Dim finaltest
                        finaltest = this.ident(checkdependfinal)
                        If partm2 = finaltest Then
                            checkdepend2 = checkdependfinal
                        End If

                    Next checkdependfinal
                End If

                Dim finalwrite
                finalwrite = ""
                ' A result of 0 gives the unknown text, and a result of -1 marks the reference as
                ' nulled.
                If checkdepend2 > 0 Then
                    finalwrite = this.name(checkdepend2)
                End If
                If checkdepend2 = 0 Then
                    finalwrite = "Unknown Dependancy"
                End If
                If checkdepend2 = -1 Then
                    finalwrite = "Nulled Out"
                End If
                finalwrite = partm + " - " + finalwrite

                dependxcount = dependxcount + 1
            End If
        Next checkdependx
        ' One more slot is filled after the scan, so dependxcount ends one above the number of
        ' matches.
        dependx(dependxcount) = checkdependxcount
        dependxcount = dependxcount + 1

    End Function

End Class
