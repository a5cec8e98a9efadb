' Splices a new block of `xsize` bytes into the file named in `filename1`, directly after its
' 2048-byte header. Everything behind the old block is moved, and offsets that point past the
' splice are repaired. `injectbsp2` reads the header and the tail, adds the size difference to two
' little-endian header fields, and patches a size and magic into the tail. It then writes the
' header, `meta` and the tail back, and calls `loadmap` and then `fixraw`. The size difference
' reaches `fixraw` only through `prog.Text`, so `fixraw` depends on `injectbsp2` having set it.
' The remaining handlers toggle menu flags, open other forms and clear the window.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Friend WithEvents prog As System.Windows.Forms.TextBox
    Friend WithEvents MenuItem9 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem10 As System.Windows.Forms.MenuItem
    Friend WithEvents askto As System.Windows.Forms.MenuItem

    ''' <summary>
    ''' Bytes of the new block; they must be filled before `injectbsp2`, which writes them at
    ''' 1-based position 2049, right after the header.
    ''' </summary>
    Dim meta As Byte()
    Dim bitmap As bitmap2

    ''' <summary>
    ''' Late-bound fields shared by the file routines; `mhandle` holds the current file number and
    ''' `mhandlesize` that file's length.
    ''' </summary>
    Dim loaded, mhandle, tagcount, mhandlesize As Object

    ''' <summary>
    ''' `xsize` is the new block's byte length; `xmagic` is read as an 8-digit hex string whose last
    ''' digit pair is written first.
    ''' </summary>
    Function injectbsp2(ByVal xoffset, ByVal xsize, ByVal xmagic)
        prog.Text = "0"
        Dim prg As Integer
        Dim groupbuffer, groupbuffer2, cnt, sizehex, FindTagActions As Object
        Dim oldside, nowside, strside, bytecnt, newbsp, datapart As Object
        Dim newsize() As Object
        Dim datbuff(xsize - 1), datbuff3() As Byte
        ' `FileGet` from 1-based position 1 fills all 2048 header bytes.
        Dim updatehdr(2047) As Byte
        mhandle = FreeFile()
        FileOpen(mhandle, filename1.Text, OpenMode.Binary, OpenAccess.Default, OpenShare.Default)
        mhandlesize = LOF(mhandle)

        If mhandlesize = 0 Then
            FileClose(mhandle)
            MsgBox("Empty file")
        Else
            FileGet(mhandle, updatehdr, 1)
            FileClose(mhandle)
            ' Bytes 11 down to 8 as hex pairs give the big-endian spelling of a little-endian
            ' 32-bit field, e.g. bytes 8..11 = A0 86 01 00 yield "000186A0" = 100000; the padding
            ' loop is needed because `Hex$(1)` is "1", not "01".
            newsize = New Object() {Hex$(updatehdr(11)), Hex$(updatehdr(10)), Hex$(updatehdr(9)), Hex$(updatehdr(8))}
            For cnt = 0 To 3 Step 1
                If Len(newsize(cnt)) < 2 Then
                    newsize(cnt) = "0" & newsize(cnt)
                End If
            Next
            strside = newsize(0) + newsize(1) + newsize(2) + newsize(3)
            groupbuffer = Convert.ToInt64(strside, 16)

            newsize(0) = Hex$(updatehdr(19))
            newsize(1) = Hex$(updatehdr(18))
            newsize(2) = Hex$(updatehdr(17))
            newsize(3) = Hex$(updatehdr(16))
            For cnt = 0 To 3 Step 1
                If Len(newsize(cnt)) < 2 Then
                    newsize(cnt) = "0" & newsize(cnt)
                End If
            Next
            strside = newsize(0) + newsize(1) + newsize(2) + newsize(3)
            groupbuffer2 = Convert.ToInt64(strside, 16)

            ' `bytecnt` is where the tail will start, `newbsp` where it starts now; `oldside` is
            ' `xsize` minus the old block size and is negative when the block shrinks.
            bytecnt = 2048 + xsize
            newbsp = 2048 + bsp.size(0)
            oldside = bytecnt - newbsp
            nowside = mhandlesize - newbsp
            datapart = nowside
            ' Grown or shrunk, the whole tail behind the old block moves. E.g. file 100000 bytes,
            ' old block 30000, new 31000: newbsp 32048, oldside 1000, datapart 67952.
            ReDim datbuff3(datapart - 1)
            ' The file is opened again and the tail is read from 1-based `newbsp + 1`, i.e.
            ' zero-based offset `newbsp`, to the end.
            mhandle = FreeFile()
            FileOpen(mhandle, filename1.Text, OpenMode.Binary, OpenAccess.Default, OpenShare.Default)
            mhandlesize = LOF(mhandle)
            If mhandlesize = 0 Then
                FileClose(mhandle)
                MsgBox("Empty file")
            Else
                FileGet(mhandle, datbuff3, newbsp + 1)
                FileClose(mhandle)

                ' Both header fields grow by the size difference; `map.eof` takes the new first
                ' value before it becomes a hex string.
                groupbuffer = groupbuffer + oldside
                groupbuffer2 = groupbuffer2 + oldside
                map.eof = groupbuffer
                groupbuffer = Hex$(groupbuffer)
                groupbuffer2 = Hex$(groupbuffer2)
                Do Until Len(groupbuffer) >= 8
                    groupbuffer = "0" + groupbuffer
                Loop
                Do Until Len(groupbuffer2) >= 8
                    groupbuffer2 = "0" + groupbuffer2
                Loop
                ' Written back low byte first, e.g. 100000 + 1000 = 101000 = "00018A88" gives
                ' bytes 8..11 = 88 8A 01 00.
                updatehdr(11) = Convert.ToInt64(Mid(groupbuffer, 1, 2), 16)
                updatehdr(10) = Convert.ToInt64(Mid(groupbuffer, 3, 2), 16)
                updatehdr(9) = Convert.ToInt64(Mid(groupbuffer, 5, 2), 16)
                updatehdr(8) = Convert.ToInt64(Mid(groupbuffer, 7, 2), 16)
                updatehdr(19) = Convert.ToInt64(Mid(groupbuffer2, 1, 2), 16)
                updatehdr(18) = Convert.ToInt64(Mid(groupbuffer2, 3, 2), 16)
                updatehdr(17) = Convert.ToInt64(Mid(groupbuffer2, 5, 2), 16)
                updatehdr(16) = Convert.ToInt64(Mid(groupbuffer2, 7, 2), 16)
                ' Turns the file offset 32 bytes before the end of the `scnr` record into an index
                ' in the tail buffer; this holds only while that record lies behind the old block.
                FindTagActions = ((scnr.offset + scnr.size) - newbsp) - 32
                sizehex = Hex$(xsize)
                Do Until Len(sizehex) >= 8
                    sizehex = "0" + sizehex
                Loop
                ' Stores `xsize` little-endian at +4..+7 and `xmagic` at +8..+11 of that spot.
                datbuff3(FindTagActions + 4) = Convert.ToInt64(Mid(sizehex, 7, 2), 16)
                datbuff3(FindTagActions + 5) = Convert.ToInt64(Mid(sizehex, 5, 2), 16)
                datbuff3(FindTagActions + 6) = Convert.ToInt64(Mid(sizehex, 3, 2), 16)
                datbuff3(FindTagActions + 7) = Convert.ToInt64(Mid(sizehex, 1, 2), 16)
                datbuff3(FindTagActions + 8) = Convert.ToInt64(Mid(xmagic, 7, 2), 16)
                datbuff3(FindTagActions + 9) = Convert.ToInt64(Mid(xmagic, 5, 2), 16)
                datbuff3(FindTagActions + 10) = Convert.ToInt64(Mid(xmagic, 3, 2), 16)
                datbuff3(FindTagActions + 11) = Convert.ToInt64(Mid(xmagic, 1, 2), 16)
                ' `prog.Text` carries the size difference to `fixraw`, which reads it back with
                ' `Val`.
                prog.Text = oldside
                prg = FreeFile()
                FileOpen(prg, filename1.Text, OpenMode.Binary, OpenAccess.Write, OpenShare.Default)
                ' Header, new block and moved tail are written in file order; the tail goes to
                ' 1-based `bytecnt + 1`, right after the new block.
                FilePut(prg, updatehdr, 1)
                FilePut(prg, meta, 2049)
                FilePut(prg, datbuff3, CInt(bytecnt) + 1)
                FileClose(prg)
                ' `loadmap` runs before `fixraw`, which walks `this.tag`, `this.offset` and
                ' `this.size` for `map.tagcount` entries.
                loadmap()
                fixraw()
            End If
        End If
    End Function

    Sub fixraw()
        ' `Val` yields 0 when `prog.Text` holds no number, so the loop then rewrites offsets
        ' unchanged.
        Dim adjustment As Object = Val(prog.Text)
        Dim cnt, cnt2, datax, fix As Object
        Dim cpy, grp As Integer

        Dim newsize(), newsize2() As Object
        For cnt = 0 To map.tagcount - 1 Step 1
            ' Only "bitm" and "snd!" tags are patched; every other tag is left alone.
            If this.tag(cnt) = "bitm" Then

                metaloader(this.offset(cnt), this.size(cnt))
                checkreflexives(this.offset(cnt), this.size(cnt))
                ' The 8-digit ident is split into four byte values, in string order, into
                ' `identbytes` before `bitmapdata` is called.
                newsize = New Object() {Mid$(this.ident(cnt), 1, 2), Mid$(this.ident(cnt), 3, 2), Mid$(this.ident(cnt), 5, 2), Mid$(this.ident(cnt), 7, 2)}
                identbytes(0) = Convert.ToInt64(newsize(0), 16)
                identbytes(1) = Convert.ToInt64(newsize(1), 16)
                identbytes(2) = Convert.ToInt64(newsize(2), 16)
                identbytes(3) = Convert.ToInt64(newsize(3), 16)
                bitmapdata((this.size(cnt)))
                ' The upper bound is inclusive, so index `rawoffcount` itself is also patched.
                For cnt2 = 0 To bitmap.rawoffcount Step 1
                    ' Each raw offset is shifted and stored little-endian at its location in
                    ' `metaload`, e.g. 500000 + 1000 = 501000 = "0007A508" gives 08 A5 07 00.
                    datax = bitmap.rawoff(cnt2) + adjustment
                    fix = Hex$(datax)

                    Do Until Len(fix) >= 8
                        fix = "0" + fix
                    Loop
                    metaload(bitmap.rawoffloc(cnt2) + 0) = Convert.ToInt64(Mid(fix, 7, 2), 16)
                    metaload(bitmap.rawoffloc(cnt2) + 1) = Convert.ToInt64(Mid(fix, 5, 2), 16)
                    metaload(bitmap.rawoffloc(cnt2) + 2) = Convert.ToInt64(Mid(fix, 3, 2), 16)
                    metaload(bitmap.rawoffloc(cnt2) + 3) = Convert.ToInt64(Mid(fix, 1, 2), 16)
                Next

                cpy = FreeFile()
                FileOpen(cpy, filename1.Text, OpenMode.Binary, OpenAccess.Write, OpenShare.Default)
                ' The patched `metaload` overwrites the tag's data at 1-based `offset + 1`.
                FilePut(cpy, metaload, CInt(this.offset(cnt)) + 1)
                FileClose(cpy)
            End If
            ' Same steps as for "bitm", but using `sounddata` and the `snd` tables.
            If this.tag(cnt) = "snd!" Then
                metaloader(this.offset(cnt), this.size(cnt))
                checkreflexives(this.offset(cnt), this.size(cnt))
                newsize2 = New Object() {Mid$(this.ident(cnt), 1, 2), Mid$(this.ident(cnt), 3, 2), Mid$(this.ident(cnt), 5, 2), Mid$(this.ident(cnt), 7, 2)}
                identbytes(0) = Convert.ToInt64(newsize2(0), 16)
                identbytes(1) = Convert.ToInt64(newsize2(1), 16)
                identbytes(2) = Convert.ToInt64(newsize2(2), 16)
                identbytes(3) = Convert.ToInt64(newsize2(3), 16)
                sounddata(this.size(cnt))
                For cnt2 = 0 To snd.rawoffcount Step 1
                    datax = snd.rawoff(cnt2) + adjustment
                    fix = Hex$(datax)

                    Do Until Len(fix) >= 8
                        fix = "0" + fix
                    Loop

                    metaload(snd.rawoffloc(cnt2) + 0) = Convert.ToInt64(Mid(fix, 7, 2), 16)
                    metaload(snd.rawoffloc(cnt2) + 1) = Convert.ToInt64(Mid(fix, 5, 2), 16)
                    metaload(snd.rawoffloc(cnt2) + 2) = Convert.ToInt64(Mid(fix, 3, 2), 16)
                    metaload(snd.rawoffloc(cnt2) + 3) = Convert.ToInt64(Mid(fix, 1, 2), 16)
                Next

                grp = FreeFile()
                FileOpen(grp, filename1.Text, OpenMode.Binary, OpenAccess.Write, OpenShare.Default)
                FilePut(grp, metaload, CInt(this.offset(cnt)) + 1)
                FileClose(grp)
            End If

        Next
        ' A single message after every tag has been visited.
        MsgBox("Done")
    End Sub

    Private Sub MenuItem5_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem5.Click
        f2 = New Form2
        f2.Show()
    End Sub

    Private Sub MenuItem9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem9.Click
        ' The check mark and `showdepend` always flip together.
        If MenuItem9.Checked = True Then : MenuItem9.Checked = False : showdepend = False
        Else : MenuItem9.Checked = True : showdepend = True
        End If
    End Sub

    Private Sub MenuItem10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem10.Click
        ' The check mark and `showlone` always flip together.
        If MenuItem10.Checked = True Then : MenuItem10.Checked = False : showlone = False
        Else : showlone = True : MenuItem10.Checked = True
        End If
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        f3 = New Form3
        f3.Show()
    End Sub

    Private Sub askto_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles askto.Click
        ' Only the check mark changes here; no flag is set.
        If askto.Checked = True Then : askto.Checked = False
        Else : askto.Checked = True
        End If
    End Sub

    Private Sub MenuItem12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem12.Click
        ' Resets `loaded` and clears the tag lists on this form and on `f5`, the tree and the id
        ' list, then restores the caption and height.
        loaded = 0
        id.Items.Clear()
        tagtype1.Enabled = False
        tagtype2.Enabled = False
        tagtype3.Enabled = False
        f5.tagtypex.Items.Clear()
        f5.tagtypex2.Items.Clear()
        Me.tagtypex.Items.Clear()
        Me.tagtypex2.Items.Clear()
        Me.ListBox1.Items.Clear()
        Me.TreeView1.Sorted = False
        Me.TreeView1.Nodes.Clear()
        Me.tagtype1.Items.Clear()
        Me.tagtype2.Items.Clear()
        Me.tagtype3.Items.Clear()
        Me.Text = "Xinject"
        Me.Height = "340"
    End Sub

End Class
