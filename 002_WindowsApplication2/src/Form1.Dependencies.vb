' Scans a binary file, loaded into the metaload byte buffer, for tag references and lists each
' find in ListBox1. metaloader must run first: it fills metaload from filename1.Text starting at a
' given offset, and both scans then walk that buffer in 4-byte words. checkdepend records
' four-character classes found in tagtype1 and resolves the ident 12 bytes later against
' this.ident. checkloneids records words that match id entries or are all 0x58 bytes. Both scans
' share ListBox1, the progress bars on this form and f4, and the wait cursor, and each fills its
' own set of parallel arrays with offsets, names and tags.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Friend WithEvents id As System.Windows.Forms.ComboBox
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar

    ''' <summary>
    ''' Parallel arrays filled by checkdepend at index dependcount, holding the class's byte offset,
    ''' the resolved name and the class text; they must already be allocated large enough before a
    ''' scan writes into them.
    ''' </summary>
    Dim depend As Object()
    Dim dependname As Object()
    Dim dependtag As Object()
    ''' <summary>
    ''' Parallel arrays filled by checkloneids at index loneidcount, holding the word's byte offset,
    ''' its name and its tag; they have the same allocation requirement.
    ''' </summary>
    Dim loneid As Object()
    Dim loneidname As Object()
    Dim loneidtag As Object()
    Dim loneidcount

    Function metaloader(ByVal yoffset, ByVal ysize)
        'Open file and read to metaload array
        ReDim metaload(CInt(ysize - 1))
        mhandle = FreeFile()
        FileOpen(mhandle, filename1.Text, OpenMode.Binary)
        mhandlesize = LOF(mhandle)
        ' An empty file shows a message and returns before reading, so the buffer just resized by
        ' ReDim is not filled.
        If mhandlesize = 0 Then
            FileClose(mhandle)
            MsgBox("Empty file")
            Exit Function
        End If
        ' FileGet positions are 1-based, so yoffset + 1 reads from zero-based byte yoffset.
        FileGet(mhandle, metaload, yoffset + 1)
        FileClose(mhandle)
    End Function
    Function checkloneids(ByVal tsize)
        'Finds all loneIDs in file and lists them in listbox

        'Determine if cursor is whatever in order to set again at end of function
        Dim cursorset = 0
        ' If a caller already set the wait cursor, it is left in place, and only a cursor set here
        ' is reset at the end.
        If Windows.Forms.Cursor.Current Is Cursors.WaitCursor Then cursorset = 1
        If cursorset = 0 Then Me.Cursor = Cursors.WaitCursor

        Dim i
        Dim i1
        Dim x1
        Dim y1
        Dim z1
        Dim ctag
        Dim ztemp
        loneidcount = 0
        'Code loop for loneids

        'Set up progress bar stuff
        Dim i9 = 0
        ' ptstep is 1% of the byte count, so (i / ptstep) * 4 is the byte offset as a percentage;
        ' with tsize 4000, ptstep is 40 and word i = 500 (byte 2000) shows 50.
        Dim ptstep = tsize / 100
        f4.Visible = True
        ' Starting at word 4 keeps the look-back read at (i * 4) - 12 at byte 4 or later.
        For i = 4 To ((Val(tsize)) / 4) - 2

            '-----progress bar-----
            Dim ptemp = ((i / ptstep) * 4)
            ProgressBar1.Value = ptemp
            f4.ProgressBar1.Value = ptemp

            'Counts to 100 based off the byte count.
            '-----end of progress bar-----

            Dim tag2(3)
            ' Stops the scan when the word would run past the end of the buffer.
            If (((i * 4) + 3) >= metaload.Length) Then
                Exit Function
            End If
            tag2(0) = Hex(metaload((i * 4)))
            tag2(1) = Hex(metaload(((i * 4) + 1)))
            tag2(2) = Hex(metaload(((i * 4) + 2)))
            tag2(3) = Hex(metaload(((i * 4) + 3)))
            ' Hex drops leading zeros, so each byte is padded to two digits; bytes 10, 255, 0, 3
            ' give 0AFF0003, in file byte order.
            For i1 = 0 To 3
                If Len(tag2(i1)) < 2 Then
                    tag2(i1) = "0" + tag2(i1)
                End If
            Next i1
            x1 = (tag2(0) + tag2(1) + tag2(2) + tag2(3))
            ' A word of four 0x58 bytes is listed as an unknown lone ID without a lookup.
            If (x1 <> "58585858") Then
                i9 = 0
                tag2(0) = Chr(metaload(((i * 4) - 12)))
                tag2(1) = Chr(metaload(((i * 4) - 11)))
                tag2(2) = Chr(metaload(((i * 4) - 10)))
                tag2(3) = Chr(metaload(((i * 4) - 9)))
                ' The four bytes 12 earlier are reversed into text, so bytes a, b, c, d read as
                ' dcba, the same form checkdepend compares against tagtype1.
                y1 = (tag2(3) + tag2(2) + tag2(1) + tag2(0))
                ctag = -1

                ' FindString is a case-insensitive prefix match, so the first id item starting
                ' with x1 wins, and its index is then used for this.name and this.tag.
                If id.FindString(x1) >= 0 Then
                    ctag = id.FindString(x1)
                End If
                ztemp = tagtype1.FindString(y1)
                ' A known class 12 bytes earlier marks the word as the ident inside a dependency
                ' entry, which checkdepend lists, so it is skipped here.
                If ztemp >= 0 Then
                    ctag = -1
                End If

                z1 = ""
                If ctag < 0 Then
                    ' Unmatched words jump to label 5, skipping the listing and the count.
                    GoTo 5
                End If
            Else
                i9 = 1
            End If

            If i9 = 0 Then
                z1 = this.name(ctag)
                z1 = (Str(ListBox1.Items.Count) + ". Lone ID - " + this.tag(ctag) + " - " + z1)

                loneidname(loneidcount) = this.name(ctag)
                loneidtag(loneidcount) = this.tag(ctag)
            Else
                z1 = Str(ListBox1.Items.Count) + ". Lone ID - " & "Unknown Lone ID"
                loneidname(loneidcount) = "Unknown Lone ID"

            End If
            ListBox1.Items.Add(z1)
            ' Stores the word's byte offset, not its word index.
            loneid(loneidcount) = (i * 4)
            loneidcount = (loneidcount + 1)
5:
            ' DoEvents lets the form repaint and the progress bars update during the long loop.
            Application.DoEvents()
        Next i
        If cursorset = 0 Then Me.Cursor = Cursors.Default
        f4.Visible = False
        Exit Function
    End Function
    Function checkdepend(ByVal tsize)
        'Finds dependancies in each file and lists them in listbox

        Dim i
        Dim i1
        Dim ctag
        Dim ctempz

        'Determine if cursor is whatever in order to set again at end of function
        Dim cursorset = 0
        If Windows.Forms.Cursor.Current Is Cursors.WaitCursor Then cursorset = 1
        If cursorset = 0 Then Me.Cursor = Cursors.WaitCursor

        dependcount = 0
        'Code loop searches for dependencies


        'Set up progress bar stuff
        Dim ptstep = tsize / 100
        f4.Visible = True
        ' A dependency's ident sits 12 bytes past its class, so the last class read is 16 bytes
        ' before the end.
        For i = 0 To ((Val(tsize)) / 4) - 4

            '-----progress bar-----
            Dim ptemp = ((i / ptstep) * 4)
            ProgressBar1.Value = ptemp
            f4.ProgressBar1.Value = ptemp

            'Counts to 100 based off the byte count.
            '-----end of progress bar-----

            Dim ztempz(3)
            If (((i * 4) + 3) >= metaload.Length) Then
                Exit Function
            End If
            ztempz(0) = Chr(metaload(((i * 4))))
            ztempz(1) = Chr(metaload(((i * 4) + 1)))
            ztempz(2) = Chr(metaload(((i * 4) + 2)))
            ztempz(3) = Chr(metaload(((i * 4) + 3)))
            ' Reversing the bytes turns the stored code into readable text; sbsp is skipped even
            ' if tagtype1 lists it.
            ctempz = (ztempz(3) + ztempz(2) + ztempz(1) + ztempz(0))
            If ctempz <> "sbsp" Then
                If tagtype1.FindString(ctempz) >= 0 Then
                    depend(dependcount) = ((i * 4))

                    Dim ztempz1
                    Dim itempz
                    Dim ctempz1(3)
                    ' The ident 12 bytes past the class is hex-formatted in file byte order, like
                    ' the lone-ID words, so it can be compared with the this.ident strings.
                    ctempz1(0) = Hex(metaload(((i * 4) + 12)))
                    ctempz1(1) = Hex(metaload(((i * 4) + 13)))
                    ctempz1(2) = Hex(metaload(((i * 4) + 14)))
                    ctempz1(3) = Hex(metaload(((i * 4) + 15)))
                    For itempz = 0 To 3
                        If Len(ctempz1(itempz)) < 2 Then
                            ctempz1(itempz) = "0" + ctempz1(itempz)
                        End If
                    Next itempz
                    ztempz1 = (ctempz1(0) + ctempz1(1) + ctempz1(2) + ctempz1(3))
                    ctag = -2

                    ' All-FF bytes mean no target, so the entry is listed as Nulled Out and the
                    ' ident search is skipped.
                    If ztempz1 = "FFFFFFFF" Then
                        ctag = -1
                        GoTo 20
                    End If

                    ' The loop does not stop at a match, so with duplicate idents the last
                    ' matching index below tagcount1 wins.
                    For i1 = 0 To tagcount1 - 1
                        If ztempz1 = this.ident(i1) Then
                            ctag = i1
                        End If
                    Next i1
20:
                    Dim ztemp1 = ""
                    ' ctag stays -2 when no ident matches, and that is listed as an unknown
                    ' dependency.
                    If ctag >= 0 Then
                        ztemp1 = this.name(ctag)
                    End If
                    If ctag = -2 Then
                        ztemp1 = "Unknown Dependency"
                    End If
                    If ctag = -1 Then
                        ztemp1 = "Nulled Out"
                    End If

                    dependname(dependcount) = ztemp1
                    ' dependtag keeps the class text read here, not the tag of the resolved entry.
                    dependtag(dependcount) = ctempz
                    ztemp1 = (Str(ListBox1.Items.Count) + ". Dependency - " + ctempz + " - " + ztemp1)

                    ListBox1.Items.Add(ztemp1)
                    dependcount = (dependcount + 1)
                End If
            End If
            Application.DoEvents()
        Next i
        If cursorset = 0 Then Me.Cursor = Cursors.Default
        f4.Visible = False
        Exit Function
    End Function
End Class
