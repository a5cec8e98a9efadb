' Injects an exported meta file over the meta at the hex offset typed in offset.Text, inside the
' map named by filename1.Text. Button1_Click reads the meta and its companion header, takes the
' class and two base values from the header, and asks which raw data to bring along. Unless sound
' or bitmap raw data was chosen, it rewrites the tag references and dependencies listed in the
' companion .txt file; sbsp metas are then handed to injectbsp2. Other classes get their internal
' pointers rebased to the target offset, may have sound, bitmap or model raw data written into the
' map, and are finally written with zero padding before metaloader is called. The pointer pass
' must run before the raw data blocks, because the pointer lists and structure list positions it
' leaves in skinaddy, skinsource, startofsrcskins and startofdstskins are what those blocks use;
' the form-level meta array, identbytes, mapmagic, lastsize and the map, this, snd and bitmap
' objects carry state between the steps.
Imports System.IO

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Everything runs only when offset.Text is not empty. Apart from the injectbsp2 call, the map
    ''' file is first written in the sound, bitmap or model blocks or in the final meta write, and
    ''' every Exit Sub comes before the write in its own block, so an early exit drops the in-memory
    ''' edits to meta without touching the map.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Nearly every local is Object, so arithmetic and comparisons bind at run time. Locals
        ' such as count, count2 and mapp are used before any assignment; they start as Nothing,
        ' which acts as 0 in the first comparison, sum or array index.
        Dim h12, numstructs2, t, i, skipmeta, skiproom, x1, startofdstskins, sonode, newstru, z, vx, h2, r, count, h1 As Object
        Dim bytewrite191() As Byte
        Dim nulledout, h4, si, h5, h6, er, mapp, diffskin, hz, h7, eb, diffbit, h8, h9, h10, hz2, sx, sy, count2, destskinend, giparaw, nodeix, deac, tyr, wi, wn, h11 As Object
        Dim fnum2, fnum1, fsize2, fsize1, bitraw, bitraw2 As Object
        ' Set to 1 only for sbsp, where it skips the size check and routes the method to
        ' injectbsp2 after the reference fix-up.
        Dim injectraw7 As Object = 0
        Dim iddd, srcstructs, dststructs, newtag, newname, injectstrip9, injectstrip11, slowstx2, magictemp71, w5, wz, injectraw5, spc, moe, ere, quarter, srcmetasize, zq, maskinfo, metasizeval, cha, highestoffset2, highestoffset, magictemp24 As Object
        ' injectraw, injectraw3, bitraw, bitraw2 and injectraw5 are 0/1 flags set from the Yes
        ' answers below: sound raw data, sound at end of file, bitmap raw data, bitmap at end of
        ' file and model raw data.
        Dim injectraw As Object = 0
        bitraw = 0
        injectraw5 = 0
        Dim injectraw3 As Object = 0
        bitraw2 = 0
        maskinfo = 0
        metasizeval = 0
        Dim startofsrcskins As Object = 0
        Dim destskinstart As Object = 0
        ' Val reads decimal text and gives 0 for text that does not start with a number.
        ' metasizeval is the byte size of the slot being overwritten; it bounds the size check,
        ' the destination read in the model block and the zero padding at the end.
        metasizeval = Val(metasize.Text)
        Dim magictemp37a, magictemp43, injectstrip10, vertsize, vertsizes As Object
        Dim sourcefile As Object = ""
        ' An empty offset skips straight to the message at the end of the method. The offset
        ' itself is parsed as hex further down, and Convert.ToInt64 throws on text that is not
        ' hex.
        If Len(offset.Text) > 0 Then
            Dim pointerloop, magictemp5 As Object
            Dim indexing() As Object
            Dim magictemp53 As Object
            Dim bytewrite15() As Byte
            Dim answer As Object
            Dim swam As Integer
            Dim identparts(3) As Object
            ' ident.Text must hold eight hex digits. identbytes gets them as four bytes in the
            ' order typed, and those bytes are written straight into sound and bitmap records.
            identparts(0) = Mid(ident.Text, 1, 2)
            identparts(1) = Mid(ident.Text, 3, 2)
            identparts(2) = Mid(ident.Text, 5, 2)
            identparts(3) = Mid(ident.Text, 7, 2)
            identbytes(0) = Convert.ToInt64(identparts(0), 16)
            identbytes(1) = Convert.ToInt64(identparts(1), 16)
            identbytes(2) = Convert.ToInt64(identparts(2), 16)
            identbytes(3) = Convert.ToInt64(identparts(3), 16)
            Dim magictemp4() As Byte
            Dim magictemp3a, magictemp3b, data, magictemp3al, magictemp3c, magictemp3, magictemp37, namestatus As Object
            Dim indexingx() As Object
            ' metaoffset is the 0-based position of the target meta in the map file; each FilePut
            ' adds 1 to it because VB file positions start at 1.
            Dim metaoffset As Object = Convert.ToInt64(offset.Text, 16)
            Dim structlistfound As Object
            Dim skinaddy(), skinsource() As Object
            Dim magicm As Object
            Dim bytewrite4(), bytewrite5() As Byte
            Dim filename2v, filename3v, filename4v, filename2t, filename3t, filename4t As Object
            ' currentid is the class of the tag selected in the map; only the mode branch below
            ' compares it with the exported class.
            Dim currentid As Object = this.tag(selectedtag)
            Dim filename2, answerx, injectsnd, injectbit, injectraw4, injectraw8, injectraw6, chosentag, reportline As Object
            Dim injectstrip() As Object
            Dim tempnumstructs As Object
            Dim injectstrip2() As Object
            Dim file5 As FileStream
            Dim newident, fieldstart, istagref As Object
            Dim stream5 As StreamReader
            Dim answercount As Object
            Dim answernames(), answerclasses(), answertags() As Object
            Dim linekind, lineinfo, refname, refoffset, refclass, foundident As Object
            Dim magictemp2, dstskinaddy, magictemp, magic2 As Object
            Dim bytewrite() As Byte
            Dim magictemp22, magictemp38, magictemp23, magictemp39, injectsizeeof As Object
            Dim bw2(), bytewrite2() As Byte
            Dim injectraw9(), ahh() As Object
            Dim mod1 As Integer
            Dim numskins2, w3 As Object
            Dim wha() As Object
            Dim mag, setskin, tag1 As Object
            Dim tag2() As Object
            Dim bytewrite8() As Byte
            Dim gry As Object
            Dim meh() As Object
            Dim yerker, lastmag2, lastmag As Object
            Dim bytewrite13() As Byte
            Dim zec() As Object
            Dim bw3() As Byte
            Dim ahhc() As Object
            Dim bytewrite12() As Byte
            Dim mod2 As Integer
            Dim ahz, numskins, w4 As Object
            Dim zyr() As Object
            Dim mag2, setbit, tag3 As Object
            Dim tag4() As Object
            Dim bytewrite9() As Byte
            Dim gry2 As Object
            Dim meh2() As Object
            Dim yerker2, strucspan, numstructs, ecount, skinoko2, qaz, qaz2 As Object
            Dim bytewrite29() As Byte
            Dim injectstrip14(), injectstrip16() As Object
            Dim filename1x As Integer
            Dim tyt2, setvert, rrr, headdiff As Object
            Dim bytewrite67(), bytewrite68() As Byte
            Dim slowstx3 As Object
            Dim bytewrite22(), bytewrite23(), bytewrite6() As Byte
            Dim injectstrip15() As Object
            Dim bytewrite66() As Byte
            Dim magictemp72() As Object
            Dim writeoffset, vertexstructoffset, indexstructoffset, offsetsum, p2, nodecount2 As Object
            Dim wy() As Object
            Dim targetoffset, mod3, mhandlesize6 As Object
            Dim indextemp3() As Object
            Dim pp, kh, moe2, ee, ee2, kkr2, kkr As Object
            Dim dstsource(), dstaddy() As Object
            Dim reversestruct As Object
            Dim bytewrite11(), bytewrite26() As Byte
            Dim tyt, d, structid, headoff As Object
            Dim injectstrip13() As Object
            Dim abortit, stepper, headextend As Object
            Dim bytewrite56(), bytewrite57() As Byte
            Dim injectstrip12(), vertaddy() As Object
            Dim vertsize2 As Object
            Dim bytewrite24(), bytewrite25() As Byte
            Dim vertsizes2() As Object
            Dim dayzx, skinoko, structaddr, magictemp40, structaddr2, magictemp41, ew, magictemp42, magic3, structaddr3, magictemp44, structaddr4, magictemp45, ew2, vertoff, magictemp46 As Object
            Dim gre As Long
            Dim magictemp47, vertoff2, indexoffsetstring, tag6 As Object
            Dim gre2 As Long
            Dim tag7, tag8 As Object

            'ask for the exported meta file
            OpenFileDialog2.FileName = ""
            namestatus = OpenFileDialog2.ShowDialog
            ' Cancel ends the method before any file is read.
            If namestatus = System.Windows.Forms.DialogResult.Cancel Then
                Exit Sub
            End If
            sourcefile = OpenFileDialog2.FileName
            Me.Cursor = Cursors.WaitCursor

            'names of the companion files that belong to the exported meta
            filename2v = (Mid(OpenFileDialog2.FileName, 1, Len(OpenFileDialog2.FileName) - 5)) & ".datx"
            filename3v = (Mid(OpenFileDialog2.FileName, 1, Len(OpenFileDialog2.FileName) - 5)) & ".rdat"
            filename4v = (Mid(OpenFileDialog2.FileName, 1, Len(OpenFileDialog2.FileName) - 5)) & ".inti"
            filename2t = (Mid(OpenFileDialog2.FileName, 1, Len(OpenFileDialog2.FileName) - 5)) & ".intv"
            filename3t = (Mid(OpenFileDialog2.FileName, 1, Len(OpenFileDialog2.FileName) - 5)) & ".idat"
            filename4t = (Mid(OpenFileDialog2.FileName, 1, Len(OpenFileDialog2.FileName) - 5)) & ".vdat"
            filename2 = (Mid(OpenFileDialog2.FileName, 1, Len(OpenFileDialog2.FileName) - 5)) & ".txt"

            'open and read source meta
            mhandle2 = FreeFile()
            FileOpen(mhandle2, OpenFileDialog2.FileName, OpenMode.Binary)
            mhandlesize2 = LOF(mhandle2)
            maskinfo = mhandlesize2
            ' ReDim runs before the size check; for an empty file it leaves meta with no elements
            ' and the method then ends.
            ReDim meta(maskinfo - 1)
            If mhandlesize2 = 0 Then
                FileClose(mhandle2)
                MsgBox("Empty file")
                Exit Sub
            End If
            ' FileGet with a byte array reads as many bytes as the array holds, here the whole
            ' file, starting at position 1, the first byte.
            FileGet(mhandle2, meta, 1)
            FileClose(mhandle2)

            'open and read the header file
            mhandle3 = FreeFile()
            FileOpen(mhandle3, filename2v, OpenMode.Binary)
            mhandlesize3 = LOF(mhandle3)
            ReDim bytewrite15(mhandlesize3 - 1)
            If mhandlesize3 = 0 Then
                FileClose(mhandle3)
                MsgBox("Empty file")
                Exit Sub
            End If
            FileGet(mhandle3, bytewrite15, 1)
            FileClose(mhandle3)

            ReDim indexingx(3)
            indexingx(0) = Hex(bytewrite15(4))
            indexingx(1) = Hex(bytewrite15(5))
            indexingx(2) = Hex(bytewrite15(6))
            indexingx(3) = Hex(bytewrite15(7))
            ' Hex drops leading zeros, so each byte is padded to two digits before the four are
            ' joined, byte 4 first and so most significant. Example: bytes 00 01 20 00 give
            ' 00012000, which converts to 0x12000.
            For h1 = 0 To 3
                If Len(indexingx(h1)) < 2 Then
                    indexingx(h1) = "0" & indexingx(h1)
                End If
            Next h1
            magictemp3 = indexingx(0) + indexingx(1) + indexingx(2) + indexingx(3)
            magictemp3c = Convert.ToInt64(magictemp3, 16)

            indexingx(0) = Hex(bytewrite15(0))
            indexingx(1) = Hex(bytewrite15(1))
            indexingx(2) = Hex(bytewrite15(2))
            indexingx(3) = Hex(bytewrite15(3))
            For h1 = 0 To 3
                If Len(indexingx(h1)) < 2 Then
                    indexingx(h1) = "0" & indexingx(h1)
                End If
            Next h1
            ' Bytes 0-3, joined the same big-endian way, become magictemp3a, the second value
            ' taken off every pointer below.
            magictemp3b = indexingx(0) + indexingx(1) + indexingx(2) + indexingx(3)
            magictemp3a = Convert.ToInt64(magictemp3b, 16)

            ' Bytes 8-11 stay as raw bytes in file order; sound and bitmap records whose matching
            ' field equals them get identbytes written in their place.
            ReDim magictemp4(3)
            magictemp4(0) = bytewrite15(8)
            magictemp4(1) = bytewrite15(9)
            magictemp4(2) = bytewrite15(10)
            magictemp4(3) = bytewrite15(11)

            ' The class is stored with its characters reversed, so bytes 15 down to 12 are joined.
            ' Example: stored bytes p, s, b, s read as sbsp.
            magicm = Chr(bytewrite15(15)) & Chr(bytewrite15(14)) & Chr(bytewrite15(13)) & Chr(bytewrite15(12))

            ReDim indexing(3)
            indexing(0) = Hex(bytewrite15(24))
            indexing(1) = Hex(bytewrite15(25))
            indexing(2) = Hex(bytewrite15(26))
            indexing(3) = Hex(bytewrite15(27))
            For h2 = 0 To 3
                If Len(indexing(h2)) < 2 Then
                    indexing(h2) = "0" & indexing(h2)
                End If
            Next h2
            magictemp53 = indexing(0) + indexing(1) + indexing(2) + indexing(3)
            ' magictemp5 stays a hex string rather than a number and is passed only to injectbsp2.
            magictemp5 = magictemp53

            'tag name stored after the header
            data = ""
            ' Every byte from 28 to the end of the header becomes one character of the tag name,
            ' shown in namebox at the end. A header of 28 bytes or fewer gives an empty name
            ' because the loop bound is then below zero.
            For sonode = 0 To mhandlesize3 - 29
                data = data + Chr(bytewrite15(28 + sonode))
            Next sonode

            ' MsgBox returns 6 for Yes, and any other answer ends the method. Confirming sets
            ' injectraw7, which skips the size check below and sends the method to injectbsp2 once
            ' the references are fixed.
            If magicm = "sbsp" Then
                answerx = MsgBox("Are you sure you want to inject this BSP?", MsgBoxStyle.YesNo, "Inject Raw Data?")
                If answerx <> 6 Then
                    Exit Sub
                End If
                injectraw7 = 1
            End If

            If injectraw7 = 0 Then
                ' Any other class must fit in the slot being overwritten: an exported meta longer
                ' than metasizeval ends the method. Example: a 0x400-byte meta cannot go into a
                ' 0x3C0-byte slot.
                If maskinfo > metasizeval And magicm <> "sbsp" Then
                    MsgBox("The meta you are trying to inject over is too small • Size of Meta:" & Str(maskinfo))
                    Exit Sub
                End If
            End If

            ' For snd! the EOF question is asked only after Yes to the first one, so injectraw3
            ' can be 1 only when injectraw is 1. Choosing sound raw data here also skips the
            ' reference fix-up below.
            If magicm = "snd!" Then
                injectsnd = MsgBox("Do you want to inject the sound raw data?", MsgBoxStyle.YesNo, "Inject Raw Data?")
                If injectsnd = 6 Then
                    injectraw = 1
                End If
                If injectraw = 1 Then
                    injectsnd = MsgBox("Do you want to inject the sound raw data at EOF?", MsgBoxStyle.YesNo, "Inject Raw Data EOF?")
                    If injectsnd = 6 Then
                        injectraw3 = 1
                    End If
                End If
            End If
            ' Same pair of questions for bitm: bitraw2 can be 1 only when bitraw is 1, and bitraw
            ' also skips the reference fix-up.
            If magicm = "bitm" Then
                injectbit = MsgBox("Do you want to inject the bitmap raw data?", MsgBoxStyle.YesNo, "Inject Raw Data?")
                If injectbit = 6 Then
                    bitraw = 1
                End If
                If bitraw = 1 Then
                    injectbit = MsgBox("Do you want to inject the bitmap raw data at EOF?", MsgBoxStyle.YesNo, "Inject Raw Data? EOF")
                    If injectbit = 6 Then
                        bitraw2 = 1
                    End If
                End If
            End If
            ' mod2, and mode into another mode, both set injectraw5, which turns on the model raw
            ' block after the pointer pass.
            If magicm = "mod2" Then
                injectraw4 = MsgBox("Do you want to inject the model raw data?", MsgBoxStyle.YesNo, "Inject Raw Data?")
                If injectraw4 = 6 Then
                    injectraw5 = 1
                End If
            End If
            If magicm = "mode" Then
                ' Into another class, No ends the injection and Yes jumps past the raw data
                ' question, which leaves injectraw5 at 0.
                If currentid <> "mode" Then
                    injectraw6 = MsgBox("You can only inject model raw data into another model's." & vbLf & "Do you want to inject the meta only?", MsgBoxStyle.YesNo, "Inject Meta Only?")
                    If injectraw6 <> 6 Then
                        Exit Sub
                    End If
                    GoTo nobck
                End If
                injectraw8 = MsgBox("Do you want to inject the model raw data?", MsgBoxStyle.YesNo, "Inject Raw Data?")
                If injectraw8 = 6 Then
                    injectraw5 = 1
                End If
            End If
nobck:
            ' Bytes 4-7 are decoded again; magictemp3al equals magictemp3c and is the copy used
            ' for pointer rebasing and by injectbsp2.
            indexingx(0) = Hex(bytewrite15(4))
            indexingx(1) = Hex(bytewrite15(5))
            indexingx(2) = Hex(bytewrite15(6))
            indexingx(3) = Hex(bytewrite15(7))
            For h1 = 0 To 3
                If Len(indexingx(h1)) < 2 Then
                    indexingx(h1) = "0" & indexingx(h1)
                End If
            Next h1
            magictemp37 = indexingx(0) + indexingx(1) + indexingx(2) + indexingx(3)
            magictemp3al = Convert.ToInt64(magictemp37, 16)

            ReDim bytewrite4(0)
            ReDim bytewrite5(0)
            ' References are fixed only when neither sound nor bitmap raw data is injected; model,
            ' sbsp and meta-only injections all go through it.
            If bitraw = 0 And injectraw = 0 Then
                'read the dependency list and fix up every tag reference
                file5 = New FileStream(filename2, FileMode.OpenOrCreate)
                stream5 = New StreamReader(file5)
                fieldstart = 0
                istagref = 0
                ' The answer arrays have 5001 slots, and answercount counts the answers remembered
                ' so far.
                ReDim answernames(5000)
                ReDim answerclasses(5000)
                answercount = 0
                ReDim answertags(5000)
                ReDim injectstrip(5000)
                ReDim injectstrip2(5000)
                tempnumstructs = 0
                newident = ""
                chosentag = -1
                Do
                    newident = ""
                    reportline = stream5.ReadLine
                    If reportline Is Nothing Then
                        Exit Do
                    End If
                    ' begin identify element type (dependency or tag) by first 4 characters
                    linekind = Mid(reportline, 1, 4)
                    ' Lines starting with Depe are dependencies and have a 15-character
                    ' prefix. Every other line is a tag reference with a 12-character prefix.
                    ' istagref records the kind: 0 for a dependency, 1 for a tag reference.
                    If linekind = "Depe" Then
                        fieldstart = 15
                        istagref = 0
                    Else
                        fieldstart = 12
                        istagref = 1
                    End If
                    ' begin parse substring after identifier for the element info
                    lineinfo = Mid(reportline, fieldstart + 1, Len(reportline) - fieldstart)
                    ' Finds the first dash in the first ten characters after the prefix. If
                    ' there is none, z ends at 11 and fieldstart keeps the prefix length, so the
                    ' fields below are cut at those positions instead.
                    For z = 1 To 10
                        If Mid(lineinfo, z, 1) = "-" Then
                            fieldstart = z + 1
                            Exit For
                        End If
                    Next z

                    ' refoffset is the text before the dash less one character. Example: lineinfo
                    ' 1234 - bitm - name has its dash at z = 6, so fieldstart is 7, refoffset is
                    ' 1234, refclass is bitm from position 8 and refname is name from position 14.
                    ' Adding a number to refoffset converts the text as a decimal number, so
                    ' meta(refoffset + 12) is meta(1246).
                    refoffset = Mid(lineinfo, 1, z - 2)
                    refclass = Mid(lineinfo, fieldstart + 1, 4)
                    refname = Trim(Mid(lineinfo, fieldstart + 7, Len(lineinfo)))

                    'skip dependencies that are nulled out or unknown
                    If refname <> "Nulled Out" And refname <> "Unknown Dependency" Then
                        ' A map tag with the same name and class is used at once: its ident's
                        ' eight hex digits become four bytes in string order, written at +12 for a
                        ' dependency and at +0 for a tag reference, and GoTo egress moves on to
                        ' the next line.
                        For i = 0 To map.tagcount - 1
                            If this.name(i) = refname And this.tag(i) = refclass Then
                                foundident = this.ident(i)
                                If istagref = 0 Then
                                    meta(refoffset + 12) = Convert.ToInt64(Mid(foundident, 1, 2), 16)
                                    meta(refoffset + 13) = Convert.ToInt64(Mid(foundident, 3, 2), 16)
                                    meta(refoffset + 14) = Convert.ToInt64(Mid(foundident, 5, 2), 16)
                                    meta(refoffset + 15) = Convert.ToInt64(Mid(foundident, 7, 2), 16)
                                Else
                                    meta(refoffset + 0) = Convert.ToInt64(Mid(foundident, 1, 2), 16)
                                    meta(refoffset + 1) = Convert.ToInt64(Mid(foundident, 3, 2), 16)
                                    meta(refoffset + 2) = Convert.ToInt64(Mid(foundident, 5, 2), 16)
                                    meta(refoffset + 3) = Convert.ToInt64(Mid(foundident, 7, 2), 16)
                                End If
                                GoTo egress
                            End If
                        Next i
                        ' With askto unchecked the code goes to the ElseIf at the bottom, where an
                        ' unmatched tag reference gets the 0x58 fill and an unmatched dependency
                        ' keeps its exported bytes.
                        If askto.Checked = True Then
                            chosentag = -1
                            For t = 0 To tempnumstructs - 1
                                If refname = injectstrip(t) And refclass = injectstrip2(t) Then
                                    If istagref <> 1 Then
                                        GoTo egress
                                    End If
                                    meta(refoffset + 0) = Convert.ToInt64("58", 16)
                                    meta(refoffset + 1) = Convert.ToInt64("58", 16)
                                    meta(refoffset + 2) = Convert.ToInt64("58", 16)
                                    meta(refoffset + 3) = Convert.ToInt64("58", 16)
                                    GoTo egress
                                End If
                            Next t
                            'reuse an earlier answer for the same missing dependency
                            For t = 0 To answercount - 1
                                If refname = answernames(t) And refclass = answerclasses(t) Then
                                    If answertags(t) = -1 Then
                                        newident = "FFFFFFFF"
                                        nulledout = 1
                                    Else
                                        newident = this.ident(answertags(t))
                                        nulledout = 0
                                    End If
                                    chosentag = answertags(t)
                                    GoTo egression
                                End If
                            Next t
                            ' f5 is shown with both check boxes ticked and, when FindString finds
                            ' an entry starting with the missing class, with that entry selected.
                            ' The Do loop pumps messages with Application.DoEvents until f5 is
                            ' hidden, so the method waits here while the form stays responsive.
                            f5.CheckBox1.Checked = True
                            f5.CheckBox2.Checked = True
                            If f5.tagtypex.FindString(refclass) >= 0 Then f5.tagtypex.SelectedIndex = f5.tagtypex.FindString(refclass)
                            f5.Show()
                            f5.missingname.Text = refclass & " - " & refname
                            Do Until f5.Visible = False
                                Application.DoEvents()
                            Loop
                            ' Unticking CheckBox2 leaves this reference as exported; unticking
                            ' CheckBox1 keeps the answer from being remembered for later lines
                            ' with the same name and class.
                            If f5.CheckBox2.Checked = False Then
                                GoTo egress
                            End If
                            newtag = f5.tagtypex.Text
                            newname = f5.tagtypex2.Text
                            nulledout = 0
                            ' If the chosen name is not found, newident stays empty and
                            ' chosentag stays -1. A tag reference then gets the 0x58 fill
                            ' and a dependency is left unchanged.
                            If newname = "Nulled Out" Then
                                newident = "FFFFFFFF"
                                nulledout = 1
                            Else
                                ' The first map tag with the chosen class and name supplies both
                                ' the ident string and chosentag, which the dependency branch
                                ' needs to write the class bytes.
                                For x1 = 0 To map.tagcount - 1
                                    If this.tag(x1) = newtag And this.name(x1) = newname Then
                                        newident = this.ident(x1)
                                        chosentag = x1
                                        Exit For
                                    End If
                                Next x1
                            End If
                            If f5.CheckBox1.Checked = True Then
                                answerclasses(answercount) = refclass
                                answernames(answercount) = refname
                                answertags(answercount) = chosentag
                                answercount = answercount + 1
                            End If
egression:
                            'begin 4byte insert scope into meta
                            If istagref = 1 Then ' for tag reference
                                ' For a tag reference, an empty or FFFFFFFF ident is written as
                                ' four 0x58 bytes; any other ident goes in as its four bytes in
                                ' string order at +0.
                                If newident = "" Or newident = "FFFFFFFF" Then
                                    meta(refoffset + 0) = Convert.ToInt64("58", 16)
                                    meta(refoffset + 1) = Convert.ToInt64("58", 16)
                                    meta(refoffset + 2) = Convert.ToInt64("58", 16)
                                    meta(refoffset + 3) = Convert.ToInt64("58", 16)
                                Else
                                    meta(refoffset + 0) = Convert.ToInt64(Mid(newident, 1, 2), 16)
                                    meta(refoffset + 1) = Convert.ToInt64(Mid(newident, 3, 2), 16)
                                    meta(refoffset + 2) = Convert.ToInt64(Mid(newident, 5, 2), 16)
                                    meta(refoffset + 3) = Convert.ToInt64(Mid(newident, 7, 2), 16)
                                End If
                            ElseIf newident <> "" Then ' if dependency was changed
                                If nulledout = 0 Then
                                    meta(refoffset + 0) = Val(Asc(Mid(this.tag(chosentag), 4, 1)))
                                    meta(refoffset + 1) = Val(Asc(Mid(this.tag(chosentag), 3, 1)))
                                    meta(refoffset + 2) = Val(Asc(Mid(this.tag(chosentag), 2, 1)))
                                    meta(refoffset + 3) = Val(Asc(Mid(this.tag(chosentag), 1, 1)))
                                    meta(refoffset + 0 + 12) = Convert.ToInt64(Mid(newident, 1, 2), 16)
                                    meta(refoffset + 1 + 12) = Convert.ToInt64(Mid(newident, 3, 2), 16)
                                    meta(refoffset + 2 + 12) = Convert.ToInt64(Mid(newident, 5, 2), 16)
                                    meta(refoffset + 3 + 12) = Convert.ToInt64(Mid(newident, 7, 2), 16)
                                Else
                                    meta(refoffset + 0 + 12) = Convert.ToInt64(Mid(newident, 1, 2), 16)
                                    meta(refoffset + 1 + 12) = Convert.ToInt64(Mid(newident, 3, 2), 16)
                                    meta(refoffset + 2 + 12) = Convert.ToInt64(Mid(newident, 5, 2), 16)
                                    meta(refoffset + 3 + 12) = Convert.ToInt64(Mid(newident, 7, 2), 16)
                                End If
                            End If
                            'end 4byte insert scope into meta
                        ElseIf istagref = 1 Then ' tag reference not found in the map
                            meta(refoffset + 0) = Convert.ToInt64("58", 16)
                            meta(refoffset + 1) = Convert.ToInt64("58", 16)
                            meta(refoffset + 2) = Convert.ToInt64("58", 16)
                            meta(refoffset + 3) = Convert.ToInt64("58", 16)
                        End If
                    End If
egress:
                Loop Until IsNothing(reportline)
                stream5.Close()
                file5.Close()
            End If

            ' sbsp goes to injectbsp2 with its references already fixed; the Exit Sub means the
            ' pointer pass, the raw data blocks and the final meta write below do not run for it.
            If injectraw7 = 1 Then ' BSP injection
                injectbsp2(magictemp3al, maskinfo, magictemp5)
                Exit Sub
            End If

            'adjust every pointer in the meta to its new memory address
            ReDim skinaddy(5000)
            ReDim skinsource(5000)
            structlistfound = 0
            ' Scans each aligned dword from offset 4, so the dword just before it can be tested
            ' too. Example: a 0x200-byte meta gives r from 1 to 127, the last dword at 0x1FC.
            For r = 1 To mhandlesize2 / 4 - 1
                ' A dword counts as a pointer when its top byte, the last of its four
                ' little-endian bytes, is 0x80, 0x81, 0x40 or 0x41, the dword before has a zero
                ' top byte, and one of that dword's two lowest bytes is not zero. Hex gives no
                ' leading zeros, so the top byte is compared as text.
                If Hex(meta(r * 4 + 3)) = "80" Or Hex(meta(r * 4 + 3)) = "41" Or Hex(meta(r * 4 + 3)) = "40" Or Hex(meta(r * 4 + 3)) = "81" Then
                    If meta(r * 4 - 1) = 0 And (meta(r * 4 - 3) > 0 Or meta(r * 4 - 4) > 0) Then
                        ' The bytes are joined most significant first, which turns the
                        ' little-endian dword into a number.
                        indexingx(0) = Hex(meta((r * 4) + 3))
                        indexingx(1) = Hex(meta((r * 4) + 2))
                        indexingx(2) = Hex(meta((r * 4) + 1))
                        indexingx(3) = Hex(meta((r * 4) + 0))
                        For h4 = 0 To 3
                            If Len(indexingx(h4)) < 2 Then
                                indexingx(h4) = "0" & indexingx(h4)
                            End If
                        Next h4
                        magictemp = indexingx(0) + indexingx(1) + indexingx(2) + indexingx(3)
                        ' Both header values are taken off to make the pointer relative to the
                        ' start of the meta, and the result is then rebased at the target
                        ' offset. Example: a stored 0x80012345 with header values summing to
                        ' 0x80012000 gives magic2 = 0x345; with offset 0x100000 the new value
                        ' is 0x100345 plus mapmagic.
                        magic2 = Convert.ToInt64(magictemp, 16) - magictemp3al - magictemp3a
                        magictemp2 = magic2 + metaoffset + mapmagic
                        dstskinaddy = Hex(magictemp2)
                        ' Only pointers whose rebased target, without mapmagic, lies
                        ' strictly between map.tagoffset and map.mapsize are recorded.
                        If magictemp2 - mapmagic > map.tagoffset And magictemp2 - mapmagic < map.mapsize Then
                            ' count advances only when the pointer is also rewritten below, so an
                            ' entry recorded but not rewritten is replaced by the next recorded
                            ' pointer.
                            skinaddy(count) = r * 4
                            skinsource(count) = magic2
                            ' For model raw data, the first recorded pointer that sits past
                            ' the block the first pointer targets decides where the structure
                            ' list is. Normally the targets of recorded pointers 2 and 3 are
                            ' used, counting from zero, but 3 and 4 are used when that pointer
                            ' is the sixth one. structlistfound is set to 1, so this runs only once.
                            If injectraw5 = 1 And structlistfound = 0 Then
                                For si = 0 To CInt(count)
                                    If skinaddy(si) > skinsource(0) Then
                                        If si = 5 Then
                                            iddd = si
                                            startofsrcskins = skinsource(3)
                                            startofdstskins = skinsource(4)
                                            structlistfound = 1
                                            ' Same steps as the branch below, using recorded
                                            ' targets 3 and 4 instead of 2 and 3.
                                            indexingx(0) = Hex(meta(startofsrcskins + &H2B))
                                            indexingx(1) = Hex(meta(startofsrcskins + &H2A))
                                            indexingx(2) = Hex(meta(startofsrcskins + &H29))
                                            indexingx(3) = Hex(meta(startofsrcskins + &H28))
                                            For h5 = 0 To 3
                                                If Len(indexingx(h5)) < 2 Then
                                                    indexingx(h5) = "0" & indexingx(h5)
                                                End If
                                            Next h5
                                            magictemp38 = indexingx(0) + indexingx(1) + indexingx(2) + indexingx(3)
                                            magictemp37a = Convert.ToInt64(magictemp38, 16)
                                            magictemp22 = magictemp37a - magictemp3a - magictemp3al
                                            startofsrcskins = magictemp22
                                            Exit For
                                        End If
                                        iddd = si
                                        ' The dword at +0x28 of the block at startofsrcskins is
                                        ' read little-endian and made relative to the meta by
                                        ' taking off both header values. That position replaces
                                        ' startofsrcskins as the start of the 104-byte structure
                                        ' list, while startofdstskins stays the next recorded
                                        ' target and marks the list's end.
                                        startofsrcskins = skinsource(2)
                                        startofdstskins = skinsource(3)
                                        structlistfound = 1
                                        indexingx(0) = Hex(meta(startofsrcskins + &H2B))
                                        indexingx(1) = Hex(meta(startofsrcskins + &H2A))
                                        indexingx(2) = Hex(meta(startofsrcskins + &H29))
                                        indexingx(3) = Hex(meta(startofsrcskins + &H28))
                                        For h6 = 0 To 3
                                            If Len(indexingx(h6)) < 2 Then
                                                indexingx(h6) = "0" & indexingx(h6)
                                            End If
                                        Next h6
                                        magictemp39 = indexingx(0) + indexingx(1) + indexingx(2) + indexingx(3)
                                        magictemp37a = Convert.ToInt64(magictemp39, 16)
                                        magictemp23 = magictemp37a - magictemp3a - magictemp3al
                                        startofsrcskins = magictemp23
                                        Exit For
                                    End If
                                Next si
                            End If
                            ' The rebased value is split back into little-endian bytes, the last
                            ' two hex digits going to byte 0; the Mid calls expect Hex to give
                            ' eight digits.
                            ReDim bytewrite(3)
                            bytewrite(0) = Convert.ToInt64(Mid(dstskinaddy, 7, 2), 16)
                            bytewrite(1) = Convert.ToInt64(Mid(dstskinaddy, 5, 2), 16)
                            bytewrite(2) = Convert.ToInt64(Mid(dstskinaddy, 3, 2), 16)
                            bytewrite(3) = Convert.ToInt64(Mid(dstskinaddy, 1, 2), 16)

                            ' Only pointers whose new top byte is 0x80 or 0x81 are written back.
                            ' Once the structure list is known, pointers at or past
                            ' startofsrcskins keep their old values here; the model block writes
                            ' the list's +76, +80 and +100 fields itself.
                            If Hex(bytewrite(3)) = "80" Or Hex(bytewrite(3)) = "81" Then
                                If structlistfound = 1 And r * 4 < startofsrcskins Then
                                    meta(r * 4) = bytewrite(0)
                                    meta(r * 4 + 1) = bytewrite(1)
                                    meta(r * 4 + 2) = bytewrite(2)
                                    meta(r * 4 + 3) = bytewrite(3)
                                    count = count + 1
                                End If
                                If structlistfound = 0 Then
                                    meta(r * 4) = bytewrite(0)
                                    meta(r * 4 + 1) = bytewrite(1)
                                    meta(r * 4 + 2) = bytewrite(2)
                                    meta(r * 4 + 3) = bytewrite(3)
                                    count = count + 1
                                End If
                            End If
                        End If
                    End If
                End If
            Next r

            '************* inject sound raw data
            pointerloop = 0
            If injectraw = 1 Then
                numskins2 = 0
                pointerloop = 0
                ReDim injectraw9(0)
                ' mapp becomes the target of the first recorded pointer that sits past the first
                ' pointer's target; mapp starts as Nothing, so the mapp = 0 test holds until it is
                ' set. The 124-byte sound records are taken to run from there to the meta's end.
                ' Example: mapp 0x200 in a 0x3F0-byte meta leaves 496 bytes, four records.
                For pointerloop = 0 To count - 1
                    If skinaddy(pointerloop) > skinsource(0) And mapp = 0 Then
                        mapp = skinsource(pointerloop)
                        Exit For
                    End If
                Next pointerloop
                cha = mhandlesize2 - mapp
                spc = cha / 124
                ReDim ahh(spc - 1)
                ' injectsizeeof takes map.eof before any change; in EOF mode it is both where the
                ' raw data goes and the base for the new record offsets.
                injectsizeeof = map.eof
                For er = 0 To spc - 1
                    ' A record changes only when its +52 to +55 bytes match the header's raw bytes
                    ' 8-11; it then gets identbytes at +52 and again at +60.
                    If meta((er * 124) + mapp + 52) = magictemp4(0) And meta((er * 124) + mapp + 52 + 1) = magictemp4(1) And meta((er * 124) + mapp + 52 + 2) = magictemp4(2) And meta((er * 124) + mapp + 52 + 3) = magictemp4(3) Then
                        meta((er * 124) + mapp + 52) = identbytes(0)
                        meta((er * 124) + mapp + 53) = identbytes(1)
                        meta((er * 124) + mapp + 54) = identbytes(2)
                        meta((er * 124) + mapp + 55) = identbytes(3)
                        meta((er * 124) + mapp + 60) = identbytes(0)
                        meta((er * 124) + mapp + 61) = identbytes(1)
                        meta((er * 124) + mapp + 62) = identbytes(2)
                        meta((er * 124) + mapp + 63) = identbytes(3)

                        ReDim wha(3)
                        ' The +72 field is a little-endian raw data offset, read most significant
                        ' byte first into mag. ahh keeps each matching record's old offset in
                        ' order.
                        wha(0) = Hex(meta((er * 124) + mapp + 72))
                        wha(1) = Hex(meta((er * 124) + mapp + 73))
                        wha(2) = Hex(meta((er * 124) + mapp + 74))
                        wha(3) = Hex(meta((er * 124) + mapp + 75))
                        For hz = 0 To 3
                            If Len(wha(hz)) < 2 Then
                                wha(hz) = "0" & wha(hz)
                            End If
                        Next hz
                        mag = wha(3) + wha(2) + wha(1) + wha(0)
                        ahh(numskins2) = Convert.ToInt64(mag, 16)
                        numskins2 = numskins2 + 1

                        ' diffskin sums the gaps between consecutive matching offsets, so it
                        ' always equals the current offset minus the first one. Example: old
                        ' offsets 0x5000, 0x5800 and 0x6000 with base B become B, B + 0x800 and B
                        ' + 0x1000, keeping the raw data's layout.
                        If numskins2 > 1 Then
                            diffskin = diffskin + (ahh(numskins2 - 1) - ahh(numskins2 - 2))
                        Else
                            diffskin = 0
                        End If

                        If injectraw3 = 1 Then
                            setskin = diffskin + injectsizeeof
                        Else
                            setskin = diffskin + snd.rawoff(0)
                        End If
                        ' Padded to eight hex digits, then split little-endian as before and
                        ' written back over +72.
                        tag1 = Hex(setskin)
                        Do While Len(tag1) < 8
                            tag1 = "0" & tag1
                        Loop
                        ReDim tag2(3)
                        tag2(0) = Mid(tag1, 7, 2)
                        tag2(1) = Mid(tag1, 5, 2)
                        tag2(2) = Mid(tag1, 3, 2)
                        tag2(3) = Mid(tag1, 1, 2)
                        ReDim bytewrite8(3)
                        bytewrite8(0) = Convert.ToInt64(tag2(0), 16)
                        bytewrite8(1) = Convert.ToInt64(tag2(1), 16)
                        bytewrite8(2) = Convert.ToInt64(tag2(2), 16)
                        bytewrite8(3) = Convert.ToInt64(tag2(3), 16)
                        meta((er * 124) + mapp + 72) = bytewrite8(0)
                        meta((er * 124) + mapp + 73) = bytewrite8(1)
                        meta((er * 124) + mapp + 74) = bytewrite8(2)
                        meta((er * 124) + mapp + 75) = bytewrite8(3)
                        ' The 16-bit field at +64 is read as a size; only the low byte needs
                        ' padding because the high byte's digits lead the string. lastsize ends up
                        ' holding the last matching record's size.
                        ReDim wz(2)
                        wz(0) = Hex(meta((er * 124) + mapp + 64))
                        wz(1) = Hex(meta((er * 124) + mapp + 65))
                        If Len(wz(0)) < 2 Then
                            wz(0) = "0" & wz(0)
                        End If
                        w3 = wz(1) + wz(0)
                        lastsize = Convert.ToInt64(w3, 16)
                    End If
                Next er

                numskins2 = numskins2 - 1
                ' highestoffset is the raw length the records span: last offset minus first plus
                ' the last size. Example: 0x5000 to 0x6000 with a last size of 0x400 gives 0x1400.
                highestoffset = (ahh(numskins2) - ahh(0)) + lastsize

                ' The whole .rdat file is the raw data written below; its length, not
                ' highestoffset, is what lands in the map.
                mhandle3 = FreeFile()
                FileOpen(mhandle3, filename3v, OpenMode.Binary)
                mhandlesize3 = LOF(mhandle3)
                If mhandlesize3 = 0 Then
                    FileClose(mhandle3)
                    MsgBox("Empty file")
                    Exit Sub
                End If
                ReDim bytewrite2(mhandlesize3 - 1)
                FileGet(mhandle3, bytewrite2, 1)
                FileClose(mhandle3)
                ' In overwrite mode the span must fit within snd.rawsize, the room the existing
                ' sound raw data offers.
                If highestoffset > snd.rawsize And injectraw3 = 0 Then
                    MsgBox("Not enough raw data to overwrite.")
                    Exit Sub
                End If

                ReDim bw2(3)
                If injectraw3 = 1 Then
                    ' In EOF mode the span added to map.eof must not pass map.mapsize.
                    If highestoffset + map.eof > map.mapsize Then
                        MsgBox("This is not enough room to inject the raw data EOF.")
                        Exit Sub
                    End If
                    ' The new end of file grows by the full raw file length, not by highestoffset, and is
                    ' stored little-endian.
                    gry = injectsizeeof + mhandlesize3
                    freespace.Text = Str(map.mapsize - gry)
                    map.eof = gry
                    yerker = Hex(gry)
                    Do While Len(yerker) < 8
                        yerker = "0" & yerker
                    Loop
                    ReDim meh(3)
                    meh(0) = Mid(yerker, 7, 2)
                    meh(1) = Mid(yerker, 5, 2)
                    meh(2) = Mid(yerker, 3, 2)
                    meh(3) = Mid(yerker, 1, 2)
                    bw2(0) = Convert.ToInt64(meh(0), 16)
                    bw2(1) = Convert.ToInt64(meh(1), 16)
                    bw2(2) = Convert.ToInt64(meh(2), 16)
                    bw2(3) = Convert.ToInt64(meh(3), 16)
                End If

                'write the raw data into the map
                mod1 = FreeFile()
                ' Opened write-only; the raw data goes at base + 1 because file positions start at
                ' 1. In EOF mode bw2, the new end of file, goes to position 9, byte offset 8, the
                ' same four bytes the bitmap block reads as the current end of file.
                FileOpen(mod1, filename1.Text, OpenMode.Binary, OpenAccess.Write)
                If injectraw3 = 1 Then
                    FilePut(mod1, bytewrite2, CInt(injectsizeeof) + 1)
                    FilePut(mod1, bw2, 9)
                Else
                    FilePut(mod1, bytewrite2, CInt(snd.rawoff(0)) + 1)
                End If
                FileClose(mod1)
            End If

            '************* inject bitmap raw data
            If bitraw = 1 Then
                numskins = 0
                pointerloop = 0
                ' ahz is the target of the second recorded pointer; the 48-byte bitmap records are
                ' taken to run from there to the meta's end. Example: ahz 0x100 in a 0x280-byte
                ' meta leaves 384 bytes, eight records.
                ahz = skinsource(1)
                zq = mhandlesize2 - ahz
                spc = zq / 48
                ReDim ahhc(spc - 1)
                ReDim bytewrite13(3)

                mhandle3 = FreeFile()
                FileOpen(mhandle3, filename1.Text, OpenMode.Binary)
                mhandlesize3 = LOF(mhandle3)
                If mhandlesize3 = 0 Then
                    FileClose(mhandle3)
                    MsgBox("Empty file")
                    Exit Sub
                End If
                ' Four bytes from byte offset 8 of the map are read little-endian into lastmag2,
                ' the end of file stored there; unlike the sound block, EOF placement here uses
                ' this stored value rather than map.eof.
                FileGet(mhandle3, bytewrite13, 9)
                FileClose(mhandle3)

                'current end of file of the map
                ReDim zec(3)
                zec(0) = Hex(bytewrite13(3))
                zec(1) = Hex(bytewrite13(2))
                zec(2) = Hex(bytewrite13(1))
                zec(3) = Hex(bytewrite13(0))
                For h7 = 0 To 3
                    If Len(zec(h7)) < 2 Then
                        zec(h7) = "0" & zec(h7)
                    End If
                Next h7
                lastmag = zec(0) + zec(1) + zec(2) + zec(3)
                lastmag2 = Convert.ToInt64(lastmag, 16)

                For eb = 0 To spc - 1
                    ' Records whose +32 to +35 bytes match the header's raw bytes get identbytes
                    ' there; their +24 offset and +28 size fields are then handled like the sound
                    ' record's +72 and +64 fields, with diffbit keeping the running gap.
                    If meta((eb * 48) + ahz + 32) = magictemp4(0) And meta((eb * 48) + ahz + 32 + 1) = magictemp4(1) And meta((eb * 48) + ahz + 32 + 2) = magictemp4(2) And meta((eb * 48) + ahz + 32 + 3) = magictemp4(3) Then
                        meta((eb * 48) + ahz + 32) = identbytes(0)
                        meta((eb * 48) + ahz + 33) = identbytes(1)
                        meta((eb * 48) + ahz + 34) = identbytes(2)
                        meta((eb * 48) + ahz + 35) = identbytes(3)

                        ReDim zyr(3)
                        zyr(0) = Hex(meta((eb * 48) + ahz + 24))
                        zyr(1) = Hex(meta((eb * 48) + ahz + 25))
                        zyr(2) = Hex(meta((eb * 48) + ahz + 26))
                        zyr(3) = Hex(meta((eb * 48) + ahz + 27))
                        For h8 = 0 To 3
                            If Len(zyr(h8)) < 2 Then
                                zyr(h8) = "0" & zyr(h8)
                            End If
                        Next h8
                        mag2 = zyr(3) + zyr(2) + zyr(1) + zyr(0)
                        ahhc(numskins) = Convert.ToInt64(mag2, 16)
                        numskins = numskins + 1

                        If numskins > 1 Then
                            diffbit = diffbit + (ahhc(numskins - 1) - ahhc(numskins - 2))
                        Else
                            diffbit = 0
                        End If

                        If bitraw2 = 1 Then
                            setbit = diffbit + lastmag2
                        Else
                            setbit = diffbit + bitmap.rawoff(0)
                        End If
                        tag3 = Hex(setbit)
                        Do While Len(tag3) < 8
                            tag3 = "0" & tag3
                        Loop
                        ReDim tag4(3)
                        tag4(0) = Mid(tag3, 7, 2)
                        tag4(1) = Mid(tag3, 5, 2)
                        tag4(2) = Mid(tag3, 3, 2)
                        tag4(3) = Mid(tag3, 1, 2)
                        ReDim bytewrite9(3)
                        bytewrite9(0) = Convert.ToInt64(tag4(0), 16)
                        bytewrite9(1) = Convert.ToInt64(tag4(1), 16)
                        bytewrite9(2) = Convert.ToInt64(tag4(2), 16)
                        bytewrite9(3) = Convert.ToInt64(tag4(3), 16)
                        meta((eb * 48) + ahz + 24) = bytewrite9(0)
                        meta((eb * 48) + ahz + 25) = bytewrite9(1)
                        meta((eb * 48) + ahz + 26) = bytewrite9(2)
                        meta((eb * 48) + ahz + 27) = bytewrite9(3)

                        ReDim wz(3)
                        wz(0) = Hex(meta((eb * 48) + ahz + 28))
                        wz(1) = Hex(meta((eb * 48) + ahz + 29))
                        wz(2) = Hex(meta((eb * 48) + ahz + 30))
                        wz(3) = Hex(meta((eb * 48) + ahz + 31))
                        For h9 = 0 To 3
                            If Len(wz(h9)) < 2 Then
                                wz(h9) = "0" & wz(h9)
                            End If
                        Next h9
                        w4 = wz(3) + wz(2) + wz(1) + wz(0)
                        lastsize = Convert.ToInt64(w4, 16)
                    End If
                Next eb
                numskins = numskins - 1
                ' highestoffset2 is the span of the matching records; in overwrite mode it must
                ' fit within bitmap.rawsize.
                highestoffset2 = (ahhc(numskins) - ahhc(0)) + lastsize
                If highestoffset2 > bitmap.rawsize And bitraw2 = 0 Then
                    MsgBox("Not enough raw data to overwrite.")
                    Exit Sub
                End If

                mhandle3 = FreeFile()
                FileOpen(mhandle3, filename3v, OpenMode.Binary)
                mhandlesize3 = LOF(mhandle3)
                If mhandlesize3 = 0 Then
                    FileClose(mhandle3)
                    MsgBox("Empty file")
                    Exit Sub
                End If
                ReDim bytewrite12(mhandlesize3 - 1)
                FileGet(mhandle3, bytewrite12, 1)
                FileClose(mhandle3)

                ReDim bw3(3)
                If bitraw2 = 1 Then
                    ' The room check uses map.eof, while the new end of file is lastmag2 plus the
                    ' .rdat length; map.eof and freespace are then set from that new value.
                    If highestoffset2 + map.eof > map.mapsize Then
                        MsgBox("This is not enough room to inject the raw data EOF.")
                        Exit Sub
                    End If
                    gry2 = lastmag2 + mhandlesize3
                    freespace.Text = Str(map.mapsize - gry2)
                    map.eof = gry2
                    yerker2 = Hex(gry2)
                    Do While Len(yerker2) < 8
                        yerker2 = "0" & yerker2
                    Loop
                    ReDim meh2(3)
                    meh2(0) = Mid(yerker2, 7, 2)
                    meh2(1) = Mid(yerker2, 5, 2)
                    meh2(2) = Mid(yerker2, 3, 2)
                    meh2(3) = Mid(yerker2, 1, 2)
                    bw3(0) = Convert.ToInt64(meh2(0), 16)
                    bw3(1) = Convert.ToInt64(meh2(1), 16)
                    bw3(2) = Convert.ToInt64(meh2(2), 16)
                    bw3(3) = Convert.ToInt64(meh2(3), 16)
                End If

                mod2 = FreeFile()
                FileOpen(mod2, filename1.Text, OpenMode.Binary, OpenAccess.Write)
                ' The raw data goes at lastmag2 in EOF mode, followed by the new end of file at
                ' byte offset 8, and at bitmap.rawoff(0) otherwise.
                If bitraw2 = 1 Then
                    FilePut(mod2, bytewrite12, CInt(lastmag2) + 1)
                    FilePut(mod2, bw3, 9)
                Else
                    FilePut(mod2, bytewrite12, CInt(bitmap.rawoff(0)) + 1)
                End If
                FileClose(mod2)
            End If 'end inject bitmap

            '************* inject model raw data
            If injectraw5 = 1 Then
                pointerloop = 0
                srcmetasize = maskinfo
                ReDim indexingx(3)
                headoff = 0
                iddd = 0
                headextend = 0
                headdiff = 0
                ReDim injectstrip9(5000)
                ReDim injectstrip10(5000)
                d = 0
                ecount = 0
                iddd = 0
                dayzx = 0
                ' startofsrcskins and startofdstskins come from the pointer pass, so their
                ' distance in 104-byte structures is the structure count. Example: 0x270 bytes
                ' give six structures.
                strucspan = startofdstskins - startofsrcskins
                numstructs = strucspan / 104
                nodecount2 = 0
                ReDim magictemp71(5000)
                stepper = 1
                srcstructs = 0
                structid = 0

                'index offsets of the source model's structures
                For sx = 0 To numstructs - 1
                    indexingx(0) = Hex(meta(startofsrcskins + structid * 104 + 79))
                    indexingx(1) = Hex(meta(startofsrcskins + structid * 104 + 78))
                    indexingx(2) = Hex(meta(startofsrcskins + structid * 104 + 77))
                    indexingx(3) = Hex(meta(startofsrcskins + structid * 104 + 76))
                    For h10 = 0 To 3
                        If Len(indexingx(h10)) < 2 Then
                            indexingx(h10) = "0" & indexingx(h10)
                        End If
                    Next h10
                    magictemp40 = indexingx(0) + indexingx(1) + indexingx(2) + indexingx(3)
                    structaddr = Convert.ToInt64(magictemp40, 16) - magictemp3a
                    injectstrip9(structid) = structaddr
                    structid = structid + 1
                    srcstructs = srcstructs + 1
                Next sx

                ' A +100 field is kept only when its top byte is 0x80 or 0x81; the other slots of
                ' injectstrip10 stay Nothing.
                For sy = 0 To srcstructs - 1
                    If Hex(meta(startofsrcskins + sy * 104 + 103)) = "80" Or Hex(meta(startofsrcskins + sy * 104 + 103)) = "81" Then
                        indexingx(0) = Hex(meta(startofsrcskins + sy * 104 + 103))
                        indexingx(1) = Hex(meta(startofsrcskins + sy * 104 + 102))
                        indexingx(2) = Hex(meta(startofsrcskins + sy * 104 + 101))
                        indexingx(3) = Hex(meta(startofsrcskins + sy * 104 + 100))
                        For h10 = 0 To 3
                            If Len(indexingx(h10)) < 2 Then
                                indexingx(h10) = "0" & indexingx(h10)
                            End If
                        Next h10
                        magictemp41 = indexingx(0) + indexingx(1) + indexingx(2) + indexingx(3)
                        structaddr2 = Convert.ToInt64(magictemp41, 16) - magictemp3a
                        injectstrip10(sy) = structaddr2
                    End If
                Next sy

                'index list lengths of the source model
                ReDim vertsizes(srcstructs)
                slowstx2 = 0
                ReDim wy(1)
                ' Index byte lengths: the first structure's is its 16-bit +72 field times 2 plus
                ' 10, and each later one is the previous structure's index address minus its own,
                ' so the addresses are taken to go down from structure to structure. Example: a
                ' field of 0x30 gives 106 bytes. slowstx2 totals them.
                For nodeix = 0 To srcstructs - 1
                    If nodecount2 = 0 Then
                        wy(0) = Hex(meta(startofsrcskins + 72))
                        wy(1) = Hex(meta(startofsrcskins + 73))
                        If Len(wy(0)) < 2 Then
                            wy(0) = "0" & wy(0)
                        End If
                        w5 = wy(1) + wy(0)
                        w5 = Convert.ToInt64(w5, 16) * 2 + 10
                        nodecount2 = 1
                        magictemp71(nodeix) = w5
                        slowstx2 = slowstx2 + w5
                    Else
                        ew = injectstrip9(nodeix - 1) - injectstrip9(nodeix)
                        magictemp71(nodeix) = ew
                        slowstx2 = slowstx2 + ew
                    End If
                Next nodeix

                ' ReDim takes an upper bound, so this buffer holds exactly slowstx2 bytes.
                ReDim bytewrite67(slowstx2 - 1)
                ReDim bytewrite6(srcstructs * 12)
                fnum1 = FreeFile()
                ' The .idat file supplies the source indices, read from its start into the buffer
                ' sized to the computed total.
                FileOpen(fnum1, filename3t, OpenMode.Binary)
                fsize1 = LOF(fnum1)
                If fsize1 = 0 Then
                    FileClose(fnum1)
                    MsgBox("Empty file")
                    Exit Sub
                End If
                FileGet(fnum1, bytewrite67, 1)
                FileClose(fnum1)

                'vertex data lengths of the source model
                nodecount2 = 0
                vertsize = 0
                ' Vertex byte lengths are each structure's 16-bit +88 field times 32. Example:
                ' 0x100 gives 8192 bytes. vertsize totals them for the .vdat read and the room
                ' check.
                For nodeix = 0 To srcstructs - 1
                    wy(0) = Hex(meta(startofsrcskins + nodeix * 104 + 88))
                    wy(1) = Hex(meta(startofsrcskins + nodeix * 104 + 89))
                    If Len(wy(0)) < 2 Then
                        wy(0) = "0" & wy(0)
                    End If
                    w5 = wy(1) + wy(0)
                    w5 = Convert.ToInt64(w5, 16) * 32
                    vertsizes(nodeix) = w5
                    vertsize = vertsize + w5
                Next nodeix

                ReDim bytewrite56(vertsize - 1)
                fnum2 = FreeFile()
                FileOpen(fnum2, filename4t, OpenMode.Binary)
                fsize2 = LOF(fnum2)
                If fsize2 = 0 Then
                    FileClose(fnum2)
                    MsgBox("Empty file")
                    Exit Sub
                End If
                FileGet(fnum2, bytewrite56, 1)
                FileClose(fnum2)

                'read the meta that is being overwritten
                targetoffset = Convert.ToInt64(offset.Text, 16)
                mod3 = FreeFile()
                FileOpen(mod3, filename1.Text, OpenMode.Binary)
                mhandlesize6 = LOF(mod3)
                ReDim bytewrite29(metasizeval - 1)
                If mhandlesize6 = 0 Then
                    FileClose(mod3)
                    MsgBox("Empty file")
                    Exit Sub
                End If
                FileGet(mod3, bytewrite29, targetoffset + 1)
                FileClose(mod3)

                ReDim dstaddy(5000)
                ReDim dstsource(5000)
                ' This is the same pointer test as for the source meta, except that the dword
                ' before must have its top three bytes zero. Subtracting mapmagic and targetoffset
                ' makes each target relative to the destination meta.
                For r = 1 To metasizeval / 4 - 1
                    If Hex(bytewrite29(r * 4 + 3)) = "40" Or Hex(bytewrite29(r * 4 + 3)) = "41" Or Hex(bytewrite29(r * 4 + 3)) = "80" Or Hex(bytewrite29(r * 4 + 3)) = "81" Then
                        If bytewrite29(r * 4 - 1) = 0 And bytewrite29(r * 4 - 2) = 0 And bytewrite29(r * 4 - 3) = 0 And bytewrite29(r * 4 - 4) > 0 Then
                            indexingx(0) = Hex(bytewrite29((r * 4) + 3))
                            indexingx(1) = Hex(bytewrite29((r * 4) + 2))
                            indexingx(2) = Hex(bytewrite29((r * 4) + 1))
                            indexingx(3) = Hex(bytewrite29((r * 4) + 0))
                            For h11 = 0 To 3
                                If Len(indexingx(h11)) < 2 Then
                                    indexingx(h11) = "0" & indexingx(h11)
                                End If
                            Next h11
                            magictemp42 = indexingx(0) + indexingx(1) + indexingx(2) + indexingx(3)
                            magic3 = Convert.ToInt64(magictemp42, 16) - mapmagic - targetoffset
                            dstaddy(count2) = r * 4
                            dstsource(count2) = magic3
                            count2 = count2 + 1
                        End If
                    End If
                Next r

                ReDim indexingx(3)
                magictemp37a = 0
                headoff = 0
                iddd = 0
                quarter = metasizeval / 4
                headextend = 0
                destskinstart = 0
                ReDim injectstrip11(5000)
                ReDim injectstrip12(5000)
                d = 0
                iddd = 0
                ' The destination structure list is found the way the source one was: the first
                ' recorded pointer past the first target picks targets 2 and 3, or 3 and 4 when it
                ' is the sixth pointer. The +0x28 dword of that block, less mapmagic and
                ' targetoffset, gives destskinstart relative to the destination meta.
                For pointerloop = 0 To count2 - 1
                    If dstaddy(pointerloop) > dstsource(0) Then
                        If pointerloop = 5 Then
                            destskinstart = dstsource(3)
                            destskinend = dstsource(4)
                            Exit For
                        End If
                        destskinstart = dstsource(2)
                        destskinend = dstsource(3)
                        Exit For
                    End If
                Next pointerloop
                indexingx(0) = Hex(bytewrite29(destskinstart + &H2B))
                indexingx(1) = Hex(bytewrite29(destskinstart + &H2A))
                indexingx(2) = Hex(bytewrite29(destskinstart + &H29))
                indexingx(3) = Hex(bytewrite29(destskinstart + &H28))
                For h12 = 0 To 3
                    If Len(indexingx(h12)) < 2 Then
                        indexingx(h12) = "0" & indexingx(h12)
                    End If
                Next h12
                magictemp43 = indexingx(0) + indexingx(1) + indexingx(2) + indexingx(3)
                magictemp37a = Convert.ToInt64(magictemp43, 16)
                magictemp24 = magictemp37a - mapmagic - targetoffset
                destskinstart = magictemp24
                dayzx = 0
                strucspan = destskinend - destskinstart
                numstructs = strucspan / 104
                nodecount2 = 0
                ReDim magictemp72(5000)
                stepper = 1
                dststructs = 0
                structid = 0

                'index offsets of the destination model's structures
                For sx = 0 To numstructs - 1
                    ' injectstrip11 gets each destination structure's +76 index address as a map
                    ' file position, in structure order.
                    indexingx(0) = Hex(bytewrite29(destskinstart + structid * 104 + 79))
                    indexingx(1) = Hex(bytewrite29(destskinstart + structid * 104 + 78))
                    indexingx(2) = Hex(bytewrite29(destskinstart + structid * 104 + 77))
                    indexingx(3) = Hex(bytewrite29(destskinstart + structid * 104 + 76))
                    For h10 = 0 To 3
                        If Len(indexingx(h10)) < 2 Then
                            indexingx(h10) = "0" & indexingx(h10)
                        End If
                    Next h10
                    magictemp44 = indexingx(0) + indexingx(1) + indexingx(2) + indexingx(3)
                    ' Taking off only mapmagic gives a position in the map file; the FileGet
                    ' calls below use these values directly.
                    structaddr3 = Convert.ToInt64(magictemp44, 16) - mapmagic
                    injectstrip11(structid) = structaddr3
                    structid = structid + 1
                    dststructs = dststructs + 1
                Next sx

                For sy = 0 To dststructs - 1
                    ' Destination +100 fields with a top byte of 0x80 or 0x81 become map file
                    ' positions in injectstrip12.
                    If Hex(bytewrite29(destskinstart + sy * 104 + 103)) = "80" Or Hex(bytewrite29(destskinstart + sy * 104 + 103)) = "81" Then
                        indexingx(0) = Hex(bytewrite29(destskinstart + sy * 104 + 103))
                        indexingx(1) = Hex(bytewrite29(destskinstart + sy * 104 + 102))
                        indexingx(2) = Hex(bytewrite29(destskinstart + sy * 104 + 101))
                        indexingx(3) = Hex(bytewrite29(destskinstart + sy * 104 + 100))
                        For h10 = 0 To 3
                            If Len(indexingx(h10)) < 2 Then
                                indexingx(h10) = "0" & indexingx(h10)
                            End If
                        Next h10
                        magictemp45 = indexingx(0) + indexingx(1) + indexingx(2) + indexingx(3)
                        structaddr4 = Convert.ToInt64(magictemp45, 16) - mapmagic
                        injectstrip12(sy) = structaddr4
                    End If
                Next sy

                'index list lengths of the destination model
                ReDim vertsizes2(dststructs)
                slowstx3 = 0
                ' Destination index lengths follow the same rule as the source ones; slowstx3 is
                ' the index room the destination provides.
                For nodeix = 0 To dststructs - 1
                    If nodecount2 = 0 Then
                        wy(0) = Hex(bytewrite29(destskinstart + 72))
                        wy(1) = Hex(bytewrite29(destskinstart + 73))
                        If Len(wy(0)) < 2 Then
                            wy(0) = "0" & wy(0)
                        End If
                        w5 = wy(1) + wy(0)
                        w5 = Convert.ToInt64(w5, 16) * 2 + 10
                        nodecount2 = 1
                        magictemp72(nodeix) = w5
                        slowstx3 = slowstx3 + w5
                    Else
                        ew2 = injectstrip11(nodeix - 1) - injectstrip11(nodeix)
                        magictemp72(nodeix) = ew2
                        slowstx3 = slowstx3 + ew2
                    End If
                Next nodeix

                ' bytewrite68 holds slowstx3 + 1 bytes read from the last destination structure's
                ' index address; bytewrite66 holds dststructs * 12 + 1 bytes from that structure's
                ' +100 target, 12-byte entries whose +4 field is read next.
                ReDim bytewrite68(slowstx3)
                ReDim bytewrite66(dststructs * 12)
                fnum1 = FreeFile()
                FileOpen(fnum1, filename1.Text, OpenMode.Binary)
                fsize1 = LOF(fnum1)
                If fsize1 = 0 Then
                    FileClose(fnum1)
                    MsgBox("Empty file")
                    Exit Sub
                End If
                FileGet(fnum1, bytewrite68, injectstrip11(dststructs - 1) + 1)
                FileGet(fnum1, bytewrite66, injectstrip12(dststructs - 1) + 1)
                FileClose(fnum1)

                ReDim vertaddy(dststructs)
                ' vertaddy(vx) is entry vx's +4 field made a file position; vertaddy(0) is where
                ' the source vertices are written.
                For vx = 0 To dststructs - 1
                    indexingx(0) = Hex(bytewrite66(vx * 12 + 7))
                    indexingx(1) = Hex(bytewrite66(vx * 12 + 6))
                    indexingx(2) = Hex(bytewrite66(vx * 12 + 5))
                    indexingx(3) = Hex(bytewrite66(vx * 12 + 4))
                    For h10 = 0 To 3
                        If Len(indexingx(h10)) < 2 Then
                            indexingx(h10) = "0" & indexingx(h10)
                        End If
                    Next h10
                    magictemp46 = indexingx(0) + indexingx(1) + indexingx(2) + indexingx(3)
                    vertoff = Convert.ToInt64(magictemp46, 16) - mapmagic
                    vertaddy(vx) = vertoff
                Next vx

                'vertex data lengths of the destination model
                nodecount2 = 0
                vertsize2 = 0
                ' Destination vertex lengths follow the source rule; vertsize2 is the vertex room
                ' available.
                For nodeix = 0 To dststructs - 1
                    wy(0) = Hex(bytewrite29(destskinstart + nodeix * 104 + 88))
                    wy(1) = Hex(bytewrite29(destskinstart + nodeix * 104 + 89))
                    If Len(wy(0)) < 2 Then
                        wy(0) = "0" & wy(0)
                    End If
                    w5 = wy(1) + wy(0)
                    w5 = Convert.ToInt64(w5, 16) * 32
                    vertsizes2(nodeix) = w5
                    vertsize2 = vertsize2 + w5
                Next nodeix

                ReDim bytewrite57(vertsize2 - 1)
                fnum2 = FreeFile()
                FileOpen(fnum2, filename1.Text, OpenMode.Binary)
                fsize2 = LOF(fnum2)
                If fsize2 = 0 Then
                    FileClose(fnum2)
                    MsgBox("Empty file")
                    Exit Sub
                End If
                FileGet(fnum2, bytewrite57, vertaddy(0) + 1)
                FileClose(fnum2)

                abortit = 0
                ' All four checks run before the exit, so every message that applies is shown. The
                ' source must not need more meta, index or vertex bytes, or more structures, than
                ' the destination offers.
                If skipmeta = 0 And maskinfo > Val(metasize.Text) Then
                    MsgBox("Not enough room for meta. Choose another meta to overwrite.")
                    abortit = 1
                End If
                If slowstx2 > slowstx3 And skiproom = 0 Then
                    MsgBox("Not enough room for indices. Choose another model to overwrite.")
                    abortit = 1
                End If
                If vertsize > vertsize2 And skiproom = 0 Then
                    MsgBox("Not enough room for vertices. Choose another model to overwrite.")
                    abortit = 1
                End If
                If srcstructs - 1 > dststructs - 1 And skiproom = 0 Then
                    MsgBox("Not enough structures to overwrite. Choose another model to overwrite.")
                    abortit = 1
                End If
                If abortit = 1 Then
                    Exit Sub
                End If

                'new index addresses for the source structures
                ReDim indextemp3(3)
                ReDim injectstrip13(dststructs - 1)
                offsetsum = 0
                reversestruct = srcstructs - 1
                ReDim injectstrip14(srcstructs - 1)
                qaz = 0
                p2 = 0
                ReDim bytewrite11(0)
                For hz2 = 0 To srcstructs - 1
                    If qaz = 0 Then
                        ' qaz stays 0, so every pass runs this block. Index addresses are
                        ' handed out from the lowest destination index address upward,
                        ' starting with the last source structure. Example: lengths 106, 80
                        ' and 60 for three structures give the last one base + 0, the middle
                        ' one base + 60 and the first one base + 140. mapmagic is added back
                        ' so the value is stored as an address, and Hex must give eight digits
                        ' for the Mid calls below.
                        gre = injectstrip11(dststructs - 1) + offsetsum
                        deac = gre + mapmagic
                        tyr = Hex(deac)
                        offsetsum = offsetsum + magictemp71(reversestruct)
                    End If
                    injectstrip14(reversestruct) = tyr
                    reversestruct = reversestruct - 1
                Next hz2

                ReDim injectstrip15(srcstructs - 1)
                skinoko = dststructs - 1
                ' kh is how many more structures the destination has. skinoko walks down from the
                ' last destination structure and its +80 value is stored at skinoko - kh, so
                ' source structure s gets destination structure s + kh's value. Example: 5
                ' destination and 3 source structures give kh 2, pairing source 2 with destination
                ' 4 and source 0 with destination 2.
                kh = (dststructs - 1) - (srcstructs - 1)
                For hz2 = 0 To srcstructs - 1
                    ' Each source structure's +76 field gets its new index address, split
                    ' little-endian from the hex string built above.
                    indexingx(0) = Convert.ToInt64(Mid(injectstrip14(hz2), 7, 2), 16)
                    indexingx(1) = Convert.ToInt64(Mid(injectstrip14(hz2), 5, 2), 16)
                    indexingx(2) = Convert.ToInt64(Mid(injectstrip14(hz2), 3, 2), 16)
                    indexingx(3) = Convert.ToInt64(Mid(injectstrip14(hz2), 1, 2), 16)
                    meta(startofsrcskins + hz2 * 104 + 76) = indexingx(0)
                    meta(startofsrcskins + hz2 * 104 + 77) = indexingx(1)
                    meta(startofsrcskins + hz2 * 104 + 78) = indexingx(2)
                    meta(startofsrcskins + hz2 * 104 + 79) = indexingx(3)
                    indexingx(0) = Hex(bytewrite29(destskinstart + skinoko * 104 + 83))
                    indexingx(1) = Hex(bytewrite29(destskinstart + skinoko * 104 + 82))
                    indexingx(2) = Hex(bytewrite29(destskinstart + skinoko * 104 + 81))
                    indexingx(3) = Hex(bytewrite29(destskinstart + skinoko * 104 + 80))
                    For h10 = 0 To 3
                        If Len(indexingx(h10)) < 2 Then
                            indexingx(h10) = "0" & indexingx(h10)
                        End If
                    Next h10
                    magictemp47 = indexingx(0) + indexingx(1) + indexingx(2) + indexingx(3)
                    vertoff2 = Convert.ToInt64(magictemp47, 16) - mapmagic
                    injectstrip15(skinoko - kh) = vertoff2
                    skinoko = skinoko - 1
                Next hz2

                ReDim bytewrite22(dststructs * 12)
                ReDim bytewrite23(numstructs2 * 12)
                fnum1 = FreeFile()
                FileOpen(fnum1, filename1.Text, OpenMode.Binary)
                fsize1 = LOF(fnum1)
                If fsize1 = 0 Then
                    FileClose(fnum1)
                    MsgBox("Empty file")
                    Exit Sub
                End If
                ' bytewrite22 holds dststructs * 12 + 1 bytes read from the +80 target of the last
                ' destination structure; its entries get the new index addresses below.
                FileGet(fnum1, bytewrite22, injectstrip15(srcstructs - 1) + 1)
                FileClose(fnum1)

                rrr = srcstructs - 1
                moe = dststructs - 1
                ere = numstructs2 - 1
                ee = 0
                kkr = 0
                pp = 0
                tyt = srcstructs - 1
                ' Table entries are filled in reverse structure order: entry 0 gets the new
                ' index address of the last source structure, entry 1 the one before it, and
                ' so on. Entries at or past dststructs are not written, and giparaw then
                ' keeps its previous value.
                For wi = 0 To srcstructs - 1
                    ' indexoffsetstring is the new index address of source structure rrr, walking
                    ' down from the last; Val with &H parses each pair of hex digits.
                    indexoffsetstring = injectstrip14(rrr)
                    indexingx(0) = Val("&H" & Mid(indexoffsetstring, 7, 2))
                    indexingx(1) = Val("&H" & Mid(indexoffsetstring, 5, 2))
                    indexingx(2) = Val("&H" & Mid(indexoffsetstring, 3, 2))
                    indexingx(3) = Val("&H" & Mid(indexoffsetstring, 1, 2))
                    If wi < dststructs Then
                        bytewrite22(wi * 12 + 4) = indexingx(0)
                        bytewrite22(wi * 12 + 5) = indexingx(1)
                        bytewrite22(wi * 12 + 6) = indexingx(2)
                        bytewrite22(wi * 12 + 7) = indexingx(3)
                        ' Each source structure's +80 field, walking down from the last, gets
                        ' its paired destination value with mapmagic added back to undo the
                        ' subtraction made when it was read.
                        giparaw = injectstrip15(tyt) + mapmagic
                        tyt = tyt - 1
                        ee = ee + 12
                    End If
                    ' Source structure rrr's +80 field gets giparaw, split little-endian from its
                    ' hex digits.
                    tag6 = Hex(giparaw)
                    indexingx(0) = Convert.ToInt64(Mid(tag6, 7, 2), 16)
                    indexingx(1) = Convert.ToInt64(Mid(tag6, 5, 2), 16)
                    indexingx(2) = Convert.ToInt64(Mid(tag6, 3, 2), 16)
                    indexingx(3) = Convert.ToInt64(Mid(tag6, 1, 2), 16)
                    meta(startofsrcskins + rrr * 104 + 80) = indexingx(0)
                    meta(startofsrcskins + rrr * 104 + 81) = indexingx(1)
                    meta(startofsrcskins + rrr * 104 + 82) = indexingx(2)
                    meta(startofsrcskins + rrr * 104 + 83) = indexingx(3)
                    rrr = rrr - 1
                Next wi

                ReDim bytewrite24(dststructs * 12)
                ReDim bytewrite25(numstructs2 * 12)
                fnum1 = FreeFile()
                FileOpen(fnum1, filename1.Text, OpenMode.Binary)
                fsize1 = LOF(fnum1)
                If fsize1 = 0 Then
                    FileClose(fnum1)
                    MsgBox("Empty file")
                    Exit Sub
                End If
                ' bytewrite24 is the last destination structure's +100 table, dststructs * 12 + 1
                ' bytes; its entries are refilled with the new vertex addresses.
                FileGet(fnum1, bytewrite24, injectstrip12(dststructs - 1) + 1)
                FileClose(fnum1)

                'new vertex addresses for the source structures
                ReDim injectstrip16(srcstructs - 1)
                reversestruct = srcstructs - 1
                offsetsum = 0
                p2 = 0
                qaz2 = 0
                ReDim bytewrite26(newstru)
                ' Vertex addresses are handed out from vertaddy(0) upward, starting with the last
                ' source structure, and stored in injectstrip16 in hand-out order. Example:
                ' structures 0 and 1 with 8192 and 4096 vertex bytes give injectstrip16(0) = base
                ' for structure 1 and injectstrip16(1) = base + 4096 for structure 0, mapmagic
                ' included.
                For hz2 = 0 To srcstructs - 1
                    If qaz2 = 0 Then
                        gre2 = vertaddy(0) + offsetsum
                        deac = gre2 + mapmagic
                        offsetsum = offsetsum + vertsizes(reversestruct)
                    End If
                    injectstrip16(hz2) = deac
                    reversestruct = reversestruct - 1
                Next hz2

                skinoko2 = Val(srcstructs) - 1
                moe2 = dststructs - 1
                ere = numstructs2 - 1
                ee2 = 0
                kkr2 = 0
                tyt2 = srcstructs - 1
                ' Entry wn's +4 field gets injectstrip16(wn); for entries at or past dststructs
                ' both the table write and that structure's +100 update are skipped.
                For wn = 0 To srcstructs - 1
                    tag7 = Hex(injectstrip16(wn))
                    indexingx(0) = Convert.ToInt64(Mid(tag7, 7, 2), 16)
                    indexingx(1) = Convert.ToInt64(Mid(tag7, 5, 2), 16)
                    indexingx(2) = Convert.ToInt64(Mid(tag7, 3, 2), 16)
                    indexingx(3) = Convert.ToInt64(Mid(tag7, 1, 2), 16)
                    If wn < dststructs Then
                        bytewrite24(wn * 12 + 4) = indexingx(0)
                        bytewrite24(wn * 12 + 5) = indexingx(1)
                        bytewrite24(wn * 12 + 6) = indexingx(2)
                        bytewrite24(wn * 12 + 7) = indexingx(3)
                        ' Source structure skinoko2, walking down from the last, points at
                        ' table entry wn: the table's file offset plus 12 * wn, plus
                        ' mapmagic. Example: a table at 0x1000 gives 0x1000, 0x100C and
                        ' 0x1018 before mapmagic is added, for the last, second-to-last and
                        ' third-to-last structures.
                        setvert = injectstrip12(moe2) + ee2 + mapmagic
                        ee2 = ee2 + 12
                        tag8 = Hex(setvert)
                        indexingx(0) = Convert.ToInt64(Mid(tag8, 7, 2), 16)
                        indexingx(1) = Convert.ToInt64(Mid(tag8, 5, 2), 16)
                        indexingx(2) = Convert.ToInt64(Mid(tag8, 3, 2), 16)
                        indexingx(3) = Convert.ToInt64(Mid(tag8, 1, 2), 16)
                        meta(startofsrcskins + skinoko2 * 104 + 100) = indexingx(0)
                        meta(startofsrcskins + skinoko2 * 104 + 101) = indexingx(1)
                        meta(startofsrcskins + skinoko2 * 104 + 102) = indexingx(2)
                        meta(startofsrcskins + skinoko2 * 104 + 103) = indexingx(3)
                        skinoko2 = skinoko2 - 1
                    End If
                Next wn

                'write meta, indices, vertices and both tables into the map
                writeoffset = targetoffset
                filename1x = FreeFile()
                FileOpen(filename1x, filename1.Text, OpenMode.Binary, OpenAccess.Write)
                vertexstructoffset = injectstrip12(dststructs - 1)
                indexstructoffset = injectstrip15(srcstructs - 1)
                ' writeoffset and metaoffset both come from offset.Text, so the meta written here is
                ' written again at the same offset, with its padding, once this block ends.
                FilePut(filename1x, meta, CInt(writeoffset) + 1)
                ' Indices go to the last destination structure's index address, the lowest one
                ' handed out above, and vertices to vertaddy(0); bytewrite22 and bytewrite24 go
                ' back to the positions they were read from.
                FilePut(filename1x, bytewrite67, CInt(injectstrip11(dststructs - 1)) + 1)
                FilePut(filename1x, bytewrite56, CInt(vertaddy(0)) + 1)
                FilePut(filename1x, bytewrite22, CInt(indexstructoffset) + 1)
                FilePut(filename1x, bytewrite24, CInt(vertexstructoffset) + 1)
                FileClose(filename1x)
            End If

            'write the meta over the selected one, padding the rest with zeros
            answer = metasizeval - maskinfo
            If answer > 0 Then
                ReDim bytewrite191(answer - 1)
            End If
            swam = FreeFile()
            FileOpen(swam, filename1.Text, OpenMode.Binary, OpenAccess.Write)
            FilePut(swam, meta, CInt(metaoffset) + 1)
            If answer > 0 Then
                FilePut(swam, bytewrite191, CInt(metaoffset) + CInt(maskinfo) + 1)
            End If
            FileClose(swam)

            ' ListBox1 is cleared before metaloader runs for the written slot; checkdepend and
            ' checkloneids run only when showdepend and showlone are set.
            ListBox1.Items.Clear()

            metaloader(metaoffset, metasizeval)
            If showdepend = True Then
                checkdepend(metasizeval)
            End If
            If showlone = True Then
                checkloneids(metasizeval)
            End If
            ' namebox gets the name from the header, cut to the box's MaxLength.
            namebox.Text = Mid(data, 1, namebox.MaxLength)
            MsgBox("Done")
        Else
            MsgBox("choose something to inject over punk.")
        End If
    End Sub

End Class
