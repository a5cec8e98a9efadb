' Overwrites one map entry with a block exported to disk and converts each of the block's pointers
' to the target's addressing. Button2_Click_1 reads the chosen block and companion files that
' share its base name: a 24-byte .datx header giving the block's base values and type name, an
' .rdat raw data file, and for models the .intv, .idat and .vdat files. All edits are made in the
' in-memory copy of the block (mhandledata2), which is written back to the map at the end. The
' handler uses class state set elsewhere, namely mapmagic, selectedtag, lastsize and the
' mhandle2/mhandle3 handle and size fields. It then calls metaloader and checkdepend so the list
' shows the entry as rewritten.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes the exported block chosen in OpenFileDialog2 over the map entry at offset.Text in
    ''' filename1.Text and rebases its pointers. It can also place sound or bitmap raw data at
    ''' the position held in map bytes 8-11, or model index and vertex data over the target
    ''' model's. It then zero-fills the rest of the old entry and reloads the list.
    ''' </summary>
    Private Sub Button2_Click_1(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Every local here is a late-bound Object unless typed, so comparisons such as injectsound
        ' = 1 and the arithmetic on parsed hex values are resolved at run time; each inject flag
        ' stays 0 unless its Yes/No prompt is answered Yes.
        Dim injectsound As Object = 0
        Dim injectbitmap As Object = 0
        Dim injectmodel As Object = 0
        ' Becomes the byte length of the exported block, used both for the room check and for how
        ' much of the old entry is zero-filled at the end.
        Dim metadifference As Object = 0
        Dim reflextivebitmap As Object = 0
        Dim targetreflexive As Object = 0
        ' Val reads metasize.Text as decimal, unlike offset.Text which is parsed as hex; text that
        ' does not start with a number gives 0.
        Dim metasizeval As Object = Val(metasize.Text)

        Dim selectedmeta, magic, magicdata, nmsg As Object
        Dim typefilename, structualreference, referencestatic, structuresize, vertexsize As Object
        Dim loopcmm, calculatedoffset, metaheaderloc, typename As Object
        Dim awnser3, bitmapasked, modeltypeasked, awnser2 As Object
        Dim calculatedoffset5, modeltypecmp As Object
        Dim modeltypeoffset, loopcounter, QM, calculatedoffset3, calculatedoffset4, offsetcounter As Object
        Dim newoffset, newoffsethex As Object
        Dim count1sort, type2_2, QM2, QM3, calculatedoffset6, calculatedoffset7 As Object
        Dim reflexiveraw, reflexivecalc, reflexivecalc2, address1 As Object
        Dim address2, size1, adjustedsize1, frames, loopcmm2, snlsum, templast As Object
        Dim loopcounter2, loopcmm3, graigsum, sizedif, temp4, temp5, TAVC, TAVC1 As Object
        Dim highestoffset, lastsizef, lastsizef2, ADF As Object
        Dim address3, bitmapsize, adjustedsize2, loopcmm4, snlsum2, templast2 As Object
        Dim loopcounter3, loopcmm5, graigsum2, sizedif2, temp6, temp7, loopcmm6, TAVC2 As Object
        Dim highestoffset2, lastsizef3, lastsizef4, ADF2 As Object
        Dim chunkbytes, chunkcount, firstdone, sourcestructcount, chunkindex, chunkloop, padloop As Object
        Dim indexhex, indexoffset, pointerloop, pointerhex, pointeroffset As Object
        Dim sourceindexoffsets, sourcestructpointers, sourceindexsizes, sourcevertexsizes, sourcevertexoffsets As Object
        Dim sourceindexsize, sizeloop, chunksize, indexsizediff, ihandle, isize As Object
        Dim vertexloop, vertexhex, vertexoffset, sourcevertexsize, vertexsizediff, vhandle, vsize As Object
        Dim targetoffset, targethandle, targetsize, padloop2, targethex, targetoffsetvalue, targetpointercount As Object
        Dim targetreflexiveend, padloop3, targetreflexivehex, targetreflexivecalc, targetstructcount As Object
        Dim targetindexoffsets, targetindexhex, targetindexoffset, targetpointerhex, targetpointeroffset As Object
        Dim targetindexsize, targetindexdiff, targetvertexhex, targetvertexoffset, targetvertexsize, targetvertexdiff As Object
        Dim notenoughroom, skipmetacheck, skiprawcheck As Object
        Dim offsetsum, reversestruct, indexflag, newoffsetvalue, newoffsethex2, structloop As Object
        Dim targetstruct, structdifference, targetstructhex, targetstructoffset As Object
        Dim sourcestruct, targetstructindex, structloop2, indexoffsetstring, indexstructpointer, structpointerhex As Object
        Dim vertexflag, reversestruct2, lastpointerstruct, structpointeradvance, structloop3 As Object
        Dim vertexoffsethex, vertexstructpointer, structpointerhex2 As Object
        Dim writeoffset, outhandle, vertexstructoffset, indexstructoffset As Object
        Dim extrameta, ADF3 As Object
        ' The two new raw offsets are typed Long, so they are plain 64-bit sums before mapmagic is
        ' added and they are turned into hex strings.
        Dim newindexoffset As Long
        Dim newvertexoffset As Long

        Dim caloffset() As Object
        Dim size2offsetcontainerCN() As Object
        Dim size2offsetcontainerC() As Object
        Dim typeread() As Object
        Dim typevalue() As Object
        Dim finalsize() As Object
        Dim snlA() As Object
        Dim tosum() As Object
        Dim graiga() As Object
        Dim graiga2() As Object
        Dim typeread2() As Object
        Dim typevalue2() As Object
        Dim finalsize2() As Object
        Dim snlA2() As Object
        Dim tosum2() As Object
        Dim graiga3() As Object
        Dim graiga4() As Object
        Dim sizebytes() As Object
        Dim targetpointerlocations() As Object
        Dim targetpointervalues() As Object
        Dim targetindexsizes() As Object
        Dim targetvertexsizes() As Object
        Dim targetstructpointers() As Object
        Dim targetvertexoffsets() As Object
        Dim indexoffsethex() As Object
        Dim targetstructoffsets() As Object
        Dim vertexoffsetvalues() As Object

        ' mhandledata2 holds the whole exported block; every rebase below edits it in place, and
        ' it is written to the map at offset.Text once at the end, or twice on the model path.
        Dim mhandledata2() As Byte
        Dim metaheader() As Byte
        Dim type2dat() As Byte
        Dim size2offset() As Byte
        Dim bytes() As Byte
        Dim snl() As Byte
        Dim bleh() As Byte
        Dim verdata() As Byte
        Dim yow() As Byte
        Dim snl2() As Byte
        Dim bleh2() As Byte
        Dim verdata2() As Byte
        Dim yow2() As Byte
        Dim targetmeta() As Byte
        Dim sourceindexdata() As Byte
        Dim sourcevertexdata() As Byte
        Dim targetindexdata() As Byte
        Dim targetstructdata() As Byte
        Dim targetvertexdata() As Byte
        Dim targetstructblock() As Byte
        Dim targetstructblock2() As Byte
        Dim metadataextend() As Byte

        'get inject locations
        If Len(offset.Text) > 0 Then
            ' offset.Text is parsed as hex, so "1A0" gives 416; text that is not hex makes
            ' Convert.ToInt64 throw a FormatException, and nothing here catches it.
            selectedmeta = Convert.ToInt64(offset.Text, 16)
            ' magic holds the same number as metasizeval and is the size limit the block is
            ' checked against.
            magic = Val(metasize.Text)
            ' Kept for the model case: model raw data is offered only when this value reads
            ' "mode".
            magicdata = this.tag(selectedtag)
            ' Clearing FileName before ShowDialog keeps an earlier selection from being
            ' preselected.
            OpenFileDialog2.FileName = ""
            ' Cancel leaves the handler before any file is opened, so the map is untouched.
            nmsg = OpenFileDialog2.ShowDialog
            If nmsg = Windows.Forms.DialogResult.Cancel Then Exit Sub

            ' Mid drops the last five characters of the chosen path before adding the new
            ' extension, e.g. "D:\out\item.xxxx" becomes "D:\out\item.datx"; the same base is
            ' reused for the four names below.
            typefilename = Mid(OpenFileDialog2.FileName, 1, Len(OpenFileDialog2.FileName) - 5) & ".datx"
            structualreference = Mid(OpenFileDialog2.FileName, 1, Len(OpenFileDialog2.FileName) - 5) & ".rdat"
            referencestatic = Mid(OpenFileDialog2.FileName, 1, Len(OpenFileDialog2.FileName) - 5) & ".intv"
            structuresize = Mid(OpenFileDialog2.FileName, 1, Len(OpenFileDialog2.FileName) - 5) & ".idat"
            vertexsize = Mid(OpenFileDialog2.FileName, 1, Len(OpenFileDialog2.FileName) - 5) & ".vdat"

            'check metasize
            mhandle2 = FreeFile()
            ' FileOpen in Binary mode with a FreeFile number allows byte-array reads and writes at
            ' explicit 1-based positions, the pattern used for every file in this handler.
            FileOpen(mhandle2, OpenFileDialog2.FileName, OpenMode.Binary)
            mhandlesize2 = LOF(mhandle2)
            metadifference = mhandlesize2
            ' With a zero-length file this is ReDim(-1), which makes an empty array, so the size
            ' check just after it is still reached without error.
            ReDim mhandledata2(metadifference - 1)
            If mhandlesize2 = 0 Then
                FileClose(mhandle2)
                MsgBox("Empty file")
                Exit Sub
            End If
            ' FileGet into a Byte array fills the whole array from position 1, which is the first
            ' byte because these positions are 1-based.
            FileGet(mhandle2, mhandledata2, 1)
            FileClose(mhandle2)

            ' Equal sizes pass; only a block longer than the size in metasize.Text stops the
            ' inject, and this happens before any write.
            If metadifference > magic Then
                MsgBox("The meta you are trying to inject over is too small • Size of Meta:" & Str(metadifference))
                Exit Sub
            End If

            ' Only the first 24 bytes of the .datx file are read: bytes 0-3 and 4-7 are two base
            ' values, bytes 8-11 a raw tag value, and bytes 20-23 a four-character type name.
            ReDim metaheader(23)
            mhandle3 = FreeFile()
            FileOpen(mhandle3, typefilename, OpenMode.Binary)
            mhandlesize3 = LOF(mhandle3)
            If mhandlesize3 = 0 Then
                FileClose(mhandle3)
                MsgBox("Empty file")
                Exit Sub
            End If
            ' If the .datx file is shorter than 24 bytes, FileGet leaves the remaining header
            ' bytes at zero.
            FileGet(mhandle3, metaheader, 1)
            FileClose(mhandle3)

            'offset calcuator
            ReDim caloffset(3)
            ' Each byte is turned into hex and padded to two digits before joining, so the bytes
            ' are read big-endian; e.g. 01 00 00 00 gives "01000000" = 16777216, whereas without
            ' padding the text would be "1000" = 4096.
            caloffset(0) = Hex(metaheader(0))
            caloffset(1) = Hex(metaheader(1))
            caloffset(2) = Hex(metaheader(2))
            caloffset(3) = Hex(metaheader(3))
            For loopcmm = 0 To 3
                If Len(caloffset(loopcmm)) < 2 Then caloffset(loopcmm) = "0" & caloffset(loopcmm)
            Next loopcmm
            calculatedoffset = caloffset(0) & caloffset(1) & caloffset(2) & caloffset(3)
            ' metaheaderloc is the first base value; it is subtracted from pointers read out of
            ' the block to get positions relative to the block.
            metaheaderloc = Convert.ToInt64(calculatedoffset, 16)
            'end calcuation

            ReDim type2dat(3)
            ' These four raw bytes are matched, byte by byte, against a field in each sound or
            ' bitmap record below to find the records that need the new ident.
            type2dat(0) = metaheader(8)
            type2dat(1) = metaheader(9)
            type2dat(2) = metaheader(10)
            type2dat(3) = metaheader(11)

            ' Chr on each byte builds the type name that chooses which raw-data prompt, if any, is
            ' shown.
            typename = Chr(metaheader(20)) & Chr(metaheader(21)) & Chr(metaheader(22)) & Chr(metaheader(23))
            If typename = "snd!" Then
                ' MsgBox style 4 shows Yes and No buttons, and 6 is the value returned for Yes.
                awnser3 = MsgBox("Do you want to inject the sound raw data at EOF?", 4, "Inject Raw Data?")
                If awnser3 = 6 Then injectsound = 1
            End If
            If typename = "bitm" Then
                bitmapasked = MsgBox("Do you want to inject the bitmap raw data at EOF?", 4, "Inject Raw Data?")
                If bitmapasked = 6 Then injectbitmap = 1
            End If
            If typename = "mode" Then
                ' When the target is not "mode", answering No aborts and Yes injects the meta
                ' only. Only a "mode" target is asked the raw data question.
                If magicdata <> "mode" Then
                    ' Answering Yes here leaves injectmodel at 0, so the block is written without
                    ' any model raw data.
                    modeltypeasked = MsgBox("You can only inject model raw data into another model's." & vbLf & "Do you want to inject the meta only?", 4, "Inject Meta Only?")
                    If modeltypeasked <> 6 Then Exit Sub
                Else
                    ' This is the only path that sets injectmodel, which in turn loads the .intv
                    ' file and, during the rebase, locates the block's 104-byte records.
                    awnser2 = MsgBox("Do you want to inject the model raw data?", 4, "Inject Raw Data?")
                    If awnser2 = 6 Then injectmodel = 1
                End If
            End If

            'offset calcuator
            caloffset(0) = Hex(metaheader(4))
            caloffset(1) = Hex(metaheader(5))
            caloffset(2) = Hex(metaheader(6))
            caloffset(3) = Hex(metaheader(7))
            For loopcmm = 0 To 3
                If Len(caloffset(loopcmm)) < 2 Then caloffset(loopcmm) = "0" & caloffset(loopcmm)
            Next loopcmm
            ' Bytes 4-7 give the second big-endian base value, also subtracted from every pointer
            ' found in the block.
            calculatedoffset5 = caloffset(0) & caloffset(1) & caloffset(2) & caloffset(3)
            modeltypecmp = Convert.ToInt64(calculatedoffset5, 16)
            'end calcuation

            ReDim size2offset(0)
            ' The .intv file is read only for model injection; its 12-byte records give the source
            ' vertex offsets in bytes 4-7.
            If injectmodel = 1 Then
                mhandle3 = FreeFile()
                FileOpen(mhandle3, referencestatic, OpenMode.Binary)
                mhandlesize3 = LOF(mhandle3)
                If mhandlesize3 = 0 Then
                    FileClose(mhandle3)
                    MsgBox("Empty file")
                    Exit Sub
                End If
                ' size2offset is the whole .intv file; otherwise it stays one byte long and is
                ' never indexed.
                ReDim size2offset(mhandlesize3 - 1)
                FileGet(mhandle3, size2offset, 1)
                FileClose(mhandle3)
            End If

            ' Parallel tables of up to 5001 found pointers: CN holds each pointer's byte position
            ' in the block and C its value relative to the block.
            ReDim size2offsetcontainerCN(5000)
            ReDim size2offsetcontainerC(5000)
            ' Stays 0 until the model record area has been located, after which pointers at or
            ' past that area are left as read.
            modeltypeoffset = 0

            'rebase the pointers of the meta
            For loopcounter = 1 To mhandlesize2 / 4 - 1
                ' A 4-byte word is taken as a pointer when its top byte (little-endian, index +3)
                ' is 0x80 or 0x81 and the word before it has value 1 to 255, i.e. upper three
                ' bytes zero and low byte nonzero; scanning starts at word 1 so that the previous
                ' word exists.
                If (Hex(mhandledata2(loopcounter * 4 + 3)) = "80" Or Hex(mhandledata2(loopcounter * 4 + 3)) = "81") AndAlso (mhandledata2(loopcounter * 4 - 1) = 0 And mhandledata2(loopcounter * 4 - 2) = 0 And mhandledata2(loopcounter * 4 - 3) = 0 And mhandledata2(loopcounter * 4 - 4) > 0) Then
                    caloffset(0) = Hex(mhandledata2(loopcounter * 4 + 3))
                    caloffset(1) = Hex(mhandledata2(loopcounter * 4 + 2))
                    caloffset(2) = Hex(mhandledata2(loopcounter * 4 + 1))
                    caloffset(3) = Hex(mhandledata2(loopcounter * 4 + 0))
                    For QM = 0 To 3
                        If Len(caloffset(QM)) < 2 Then caloffset(QM) = "0" & caloffset(QM)
                    Next QM
                    ' The bytes are joined from +3 down to +0, so the pointer is read
                    ' little-endian; e.g. 10 20 00 80 becomes "80002010".
                    calculatedoffset3 = caloffset(0) & caloffset(1) & caloffset(2) & caloffset(3)
                    ' Taking off both base values leaves a position inside the block: with the two
                    ' bases summing to 0x80002000, pointer 0x80002010 gives 16.
                    calculatedoffset4 = Convert.ToInt64(calculatedoffset3, 16) - modeltypecmp - metaheaderloc
                    ' offsetcounter starts as Nothing, which late binding treats as 0; it only
                    ' advances when the word is rewritten below, so a pointer that is not
                    ' rewritten has its table slot reused by the next one found.
                    size2offsetcontainerCN(offsetcounter) = loopcounter * 4
                    size2offsetcontainerC(offsetcounter) = calculatedoffset4
                    ' Rebases to the target: the in-block offset plus the chosen map offset
                    ' plus mapmagic.
                    newoffset = calculatedoffset4 + selectedmeta + mapmagic
                    ' The byte split below takes this hex as exactly eight digits, splitting by
                    ' position.
                    newoffsethex = Hex(newoffset)
                    ' For model injection this runs until the record area is found: it looks for
                    ' the first recorded pointer whose position lies beyond the value of the first
                    ' pointer, C(0).
                    If injectmodel = 1 And modeltypeoffset = 0 Then
                        For count1sort = 0 To offsetcounter - 1
                            ' If that pointer is table entry 5, entries 3 and 4 give the start and
                            ' end of the area; for any other entry, 2 and 3 do.
                            If size2offsetcontainerCN(count1sort) > size2offsetcontainerC(0) Then
                                ' Example: positions 8, 16, 24, 32, 40, 48 with C(0) = 44 make
                                ' entry 5 (position 48) the first match, so C(3) and C(4) are
                                ' used.
                                If count1sort = 5 Then
                                    reflextivebitmap = size2offsetcontainerC(3)
                                    type2_2 = size2offsetcontainerC(4)
                                    modeltypeoffset = 1
                                    ' The value at +40..+43 of that spot is read little-endian as
                                    ' another pointer and turned into a block-relative position,
                                    ' which replaces reflextivebitmap as the start of the 104-byte
                                    ' records.
                                    caloffset(0) = Hex(mhandledata2(reflextivebitmap + 43))
                                    caloffset(1) = Hex(mhandledata2(reflextivebitmap + 42))
                                    caloffset(2) = Hex(mhandledata2(reflextivebitmap + 41))
                                    caloffset(3) = Hex(mhandledata2(reflextivebitmap + 40))
                                    For QM2 = 0 To 3
                                        If Len(caloffset(QM2)) < 2 Then caloffset(QM2) = "0" & caloffset(QM2)
                                    Next QM2
                                    calculatedoffset6 = caloffset(0) & caloffset(1) & caloffset(2) & caloffset(3)
                                    ' Unlike the general rebase, this subtracts metaheaderloc
                                    ' first, but the sum is the same, so 0x80002140 with bases
                                    ' summing to 0x80002000 gives 0x140.
                                    reflexiveraw = Convert.ToInt64(calculatedoffset6, 16)
                                    ' type2_2 is left as the table value, so the record area spans
                                    ' reflextivebitmap up to type2_2.
                                    reflexivecalc = reflexiveraw - metaheaderloc - modeltypecmp
                                    reflextivebitmap = reflexivecalc
                                    Exit For
                                Else
                                    ' Same lookup as above, taken one table entry earlier because
                                    ' the match was not entry 5.
                                    reflextivebitmap = size2offsetcontainerC(2)
                                    type2_2 = size2offsetcontainerC(3)
                                    modeltypeoffset = 1
                                    caloffset(0) = Hex(mhandledata2(reflextivebitmap + 43))
                                    caloffset(1) = Hex(mhandledata2(reflextivebitmap + 42))
                                    caloffset(2) = Hex(mhandledata2(reflextivebitmap + 41))
                                    caloffset(3) = Hex(mhandledata2(reflextivebitmap + 40))
                                    For QM3 = 0 To 3
                                        If Len(caloffset(QM3)) < 2 Then caloffset(QM3) = "0" & caloffset(QM3)
                                    Next QM3
                                    calculatedoffset7 = caloffset(0) & caloffset(1) & caloffset(2) & caloffset(3)
                                    reflexiveraw = Convert.ToInt64(calculatedoffset7, 16)
                                    reflexivecalc2 = reflexiveraw - metaheaderloc - modeltypecmp
                                    reflextivebitmap = reflexivecalc2
                                    Exit For
                                End If
                            End If
                        Next count1sort
                    End If

                    ' The eight hex digits are split into bytes from last to first so the pointer
                    ' is stored little-endian; "8001A010" becomes 10 A0 01 80.
                    ReDim bytes(3)
                    bytes(0) = CByte(Convert.ToInt64(Mid(newoffsethex, 7, 2), 16))
                    bytes(1) = CByte(Convert.ToInt64(Mid(newoffsethex, 5, 2), 16))
                    bytes(2) = CByte(Convert.ToInt64(Mid(newoffsethex, 3, 2), 16))
                    bytes(3) = CByte(Convert.ToInt64(Mid(newoffsethex, 1, 2), 16))

                    ' The word is rewritten only if the rebased top byte is still 0x80 or 0x81, so
                    ' a result outside that range leaves the original word.
                    If Hex(bytes(3)) = "80" Or Hex(bytes(3)) = "81" Then
                        ' Once the model record area is known, only pointers that come before it
                        ' are rebased; pointers inside or after it are handled by the model
                        ' section.
                        If modeltypeoffset = 1 And loopcounter * 4 < reflextivebitmap Then
                            mhandledata2(loopcounter * 4) = bytes(0)
                            mhandledata2(loopcounter * 4 + 1) = bytes(1)
                            mhandledata2(loopcounter * 4 + 2) = bytes(2)
                            mhandledata2(loopcounter * 4 + 3) = bytes(3)
                            offsetcounter = offsetcounter + 1
                        End If
                        ' Before the record area is found, and for every non-model block, each
                        ' qualifying pointer is rebased.
                        If modeltypeoffset = 0 Then
                            mhandledata2(loopcounter * 4) = bytes(0)
                            mhandledata2(loopcounter * 4 + 1) = bytes(1)
                            mhandledata2(loopcounter * 4 + 2) = bytes(2)
                            mhandledata2(loopcounter * 4 + 3) = bytes(3)
                            offsetcounter = offsetcounter + 1
                        End If
                    End If
                End If
            Next loopcounter

            'inject sound raw data
            address1 = 0
            ' Sound path: per-record fields are updated inside the block, then .rdat is written
            ' into the map at the position held in map bytes 8-11, and that field is advanced.
            If injectsound = 1 Then
                address2 = 0
                address1 = 0
                ' size1 starts as Nothing, so size1 = 0 holds until the first pointer lying past
                ' C(0) is found; its block-relative value marks where the 124-byte records begin.
                For address1 = 0 To offsetcounter - 1
                    If size2offsetcontainerCN(address1) > size2offsetcontainerC(0) And size1 = 0 Then
                        size1 = size2offsetcontainerC(address1)
                        Exit For
                    End If
                Next address1
                ' Everything from size1 to the end of the block is taken as 124-byte records, e.g.
                ' a 1000-byte block with size1 = 256 gives 744 / 124 = 6.
                adjustedsize1 = mhandlesize2 - size1
                frames = adjustedsize1 / 124
                ReDim typeread(3)
                ' ident.Text is cut into four two-digit hex pairs in text order, so it needs at
                ' least eight hex digits; these bytes replace the matched tag bytes.
                typeread(0) = Mid(ident.Text, 1, 2)
                typeread(1) = Mid(ident.Text, 3, 2)
                typeread(2) = Mid(ident.Text, 5, 2)
                typeread(3) = Mid(ident.Text, 7, 2)
                ReDim typevalue(3)
                typevalue(0) = Convert.ToInt64(typeread(0), 16)
                typevalue(1) = Convert.ToInt64(typeread(1), 16)
                typevalue(2) = Convert.ToInt64(typeread(2), 16)
                typevalue(3) = Convert.ToInt64(typeread(3), 16)
                ' One slot per record holds the +72 value of each matching record in order.
                ReDim finalsize(frames - 1)
                ReDim snl(3)
                mhandle3 = FreeFile()
                FileOpen(mhandle3, filename1.Text, OpenMode.Binary)
                mhandlesize3 = LOF(mhandle3)
                If mhandlesize3 = 0 Then
                    FileClose(mhandle3)
                    MsgBox("Empty file")
                    Exit Sub
                End If
                ' FileGet at position 9 reads map bytes 8-11 into snl.
                FileGet(mhandle3, snl, 9)
                FileClose(mhandle3)
                ReDim snlA(3)
                snlA(0) = Hex(snl(3))
                snlA(1) = Hex(snl(2))
                snlA(2) = Hex(snl(1))
                snlA(3) = Hex(snl(0))
                For loopcmm2 = 0 To 3
                    If Len(snlA(loopcmm2)) < 2 Then snlA(loopcmm2) = "0" & snlA(loopcmm2)
                Next loopcmm2
                ' snl is joined from byte 3 down to 0, so the field is little-endian; 00 10 00 00
                ' gives "00001000" = 4096.
                snlsum = snlA(0) & snlA(1) & snlA(2) & snlA(3)
                ' templast is the map position where the .rdat contents will be written.
                templast = Convert.ToInt64(snlsum, 16)
                For loopcounter2 = 0 To frames - 1
                    ' Only records whose +52 field equals the four tag bytes from the .datx header
                    ' are changed.
                    If mhandledata2(loopcounter2 * 124 + size1 + 52) = type2dat(0) And mhandledata2(loopcounter2 * 124 + size1 + 52 + 1) = type2dat(1) And mhandledata2(loopcounter2 * 124 + size1 + 52 + 2) = type2dat(2) And mhandledata2(loopcounter2 * 124 + size1 + 52 + 3) = type2dat(3) Then
                        ' The ident bytes are written to +52..+55 and also to +60..+63 of the
                        ' record.
                        mhandledata2(loopcounter2 * 124 + size1 + 52) = typevalue(0)
                        mhandledata2(loopcounter2 * 124 + size1 + 53) = typevalue(1)
                        mhandledata2(loopcounter2 * 124 + size1 + 54) = typevalue(2)
                        mhandledata2(loopcounter2 * 124 + size1 + 55) = typevalue(3)
                        mhandledata2(loopcounter2 * 124 + size1 + 60) = typevalue(0)
                        mhandledata2(loopcounter2 * 124 + size1 + 61) = typevalue(1)
                        mhandledata2(loopcounter2 * 124 + size1 + 62) = typevalue(2)
                        mhandledata2(loopcounter2 * 124 + size1 + 63) = typevalue(3)
                        ReDim tosum(3)
                        ' Field +72..+75 is read little-endian by joining tosum(3) down to
                        ' tosum(0) below.
                        tosum(0) = Hex(mhandledata2(loopcounter2 * 124 + size1 + 72))
                        tosum(1) = Hex(mhandledata2(loopcounter2 * 124 + size1 + 73))
                        tosum(2) = Hex(mhandledata2(loopcounter2 * 124 + size1 + 74))
                        tosum(3) = Hex(mhandledata2(loopcounter2 * 124 + size1 + 75))
                        For loopcmm3 = 0 To 3
                            If Len(tosum(loopcmm3)) < 2 Then tosum(loopcmm3) = "0" & tosum(loopcmm3)
                        Next loopcmm3
                        graigsum = tosum(3) & tosum(2) & tosum(1) & tosum(0)
                        ' finalsize(address2) records the field's old value before it is replaced.
                        finalsize(address2) = Convert.ToInt64(graigsum, 16)
                        address2 = address2 + 1
                        ' sizedif sums the gaps between successive matched values, so it equals
                        ' the latest value minus the first; with +72 values 0x300, 0x500, 0x900 it
                        ' is 0, 0x200, 0x600.
                        If address2 > 1 Then sizedif = sizedif + (finalsize(address2 - 1) - finalsize(address2 - 2)) Else sizedif = 0
                        ' New field value = map position plus the record's distance from the
                        ' first: with templast 4096 the example above gives 4096, 4608 and 5632,
                        ' keeping the records' spacing.
                        temp4 = sizedif + templast
                        temp5 = Hex(temp4)
                        ' Hex gives no leading zeros, so it is padded to eight digits for the
                        ' fixed Mid positions below.
                        Do While Len(temp5) < 8
                            temp5 = "0" & temp5
                        Loop
                        ' The padded hex is split from its last pair back to its first, storing
                        ' the value little-endian again.
                        ReDim graiga(3)
                        graiga(0) = Mid(temp5, 7, 2)
                        graiga(1) = Mid(temp5, 5, 2)
                        graiga(2) = Mid(temp5, 3, 2)
                        graiga(3) = Mid(temp5, 1, 2)
                        ReDim bleh(3)
                        bleh(0) = CByte(Convert.ToInt64(graiga(0), 16))
                        bleh(1) = CByte(Convert.ToInt64(graiga(1), 16))
                        bleh(2) = CByte(Convert.ToInt64(graiga(2), 16))
                        bleh(3) = CByte(Convert.ToInt64(graiga(3), 16))
                        mhandledata2(loopcounter2 * 124 + size1 + 72) = bleh(0)
                        mhandledata2(loopcounter2 * 124 + size1 + 73) = bleh(1)
                        mhandledata2(loopcounter2 * 124 + size1 + 74) = bleh(2)
                        mhandledata2(loopcounter2 * 124 + size1 + 75) = bleh(3)
                        ' Bytes +64 and +65 are read as a 16-bit little-endian value; only the low
                        ' byte is padded because the high byte leads the string.
                        ReDim TAVC(2)
                        TAVC(0) = Hex(mhandledata2(loopcounter2 * 124 + size1 + 64))
                        TAVC(1) = Hex(mhandledata2(loopcounter2 * 124 + size1 + 65))
                        If Len(TAVC(0)) < 2 Then TAVC(0) = "0" & TAVC(0)
                        TAVC1 = TAVC(1) & TAVC(0)
                        ' lastsize is a class field; after the loop it holds the value from the
                        ' last matching record.
                        lastsize = Convert.ToInt64(TAVC1, 16)
                    End If
                Next loopcounter2
                address2 = address2 - 1
                highestoffset = finalsize(address2) - finalsize(0) + lastsize
                mhandle3 = FreeFile()
                ' The whole .rdat file is the raw data written into the map.
                FileOpen(mhandle3, structualreference, OpenMode.Binary)
                mhandlesize3 = LOF(mhandle3)
                If mhandlesize3 = 0 Then
                    FileClose(mhandle3)
                    MsgBox("Empty file")
                    Exit Sub
                End If
                ReDim verdata(mhandlesize3 - 1)
                FileGet(mhandle3, verdata, 1)
                FileClose(mhandle3)
                ' The value put back at bytes 8-11 is the old position plus the .rdat length, e.g.
                ' 4096 + 2048 = 6144, stored as 00 18 00 00.
                lastsizef = templast + mhandlesize3
                lastsizef2 = Hex(lastsizef)
                Do While Len(lastsizef2) < 8
                    lastsizef2 = "0" & lastsizef2
                Loop
                ReDim graiga2(3)
                graiga2(0) = Mid(lastsizef2, 7, 2)
                graiga2(1) = Mid(lastsizef2, 5, 2)
                graiga2(2) = Mid(lastsizef2, 3, 2)
                graiga2(3) = Mid(lastsizef2, 1, 2)
                ReDim yow(3)
                yow(0) = CByte(Convert.ToInt64(graiga2(0), 16))
                yow(1) = CByte(Convert.ToInt64(graiga2(1), 16))
                yow(2) = CByte(Convert.ToInt64(graiga2(2), 16))
                yow(3) = CByte(Convert.ToInt64(graiga2(3), 16))
                ' The map is opened for write only in Binary mode, which writes over bytes in
                ' place rather than truncating the file.
                ADF = FreeFile()
                FileOpen(ADF, filename1.Text, OpenMode.Binary, OpenAccess.Write)
                ' Positions are 1-based, so templast + 1 puts the data at byte templast; CInt
                ' limits the position to the Int32 range.
                FilePut(CInt(ADF), verdata, CInt(templast) + 1)
                ' Bytes 8-11 are updated after the data is written, so they point past the newly
                ' written data.
                FilePut(CInt(ADF), yow, 9)
                FileClose(ADF)
            End If

            'inject bitmap raw data
            If injectbitmap = 1 Then
                ' Bitmap path: same steps as the sound path, but on 48-byte records with different
                ' field positions.
                address3 = 0
                address1 = 0
                ' The start of the bitmap records is the block-relative value of the second
                ' recorded pointer.
                bitmapsize = size2offsetcontainerC(1)
                adjustedsize2 = mhandlesize2 - bitmapsize
                ' E.g. a 600-byte block with records starting at 312 gives 288 / 48 = 6.
                frames = adjustedsize2 / 48
                ReDim typeread2(3)
                typeread2(0) = Mid(ident.Text, 1, 2)
                typeread2(1) = Mid(ident.Text, 3, 2)
                typeread2(2) = Mid(ident.Text, 5, 2)
                typeread2(3) = Mid(ident.Text, 7, 2)
                ReDim typevalue2(3)
                typevalue2(0) = Convert.ToInt64(typeread2(0), 16)
                typevalue2(1) = Convert.ToInt64(typeread2(1), 16)
                typevalue2(2) = Convert.ToInt64(typeread2(2), 16)
                typevalue2(3) = Convert.ToInt64(typeread2(3), 16)
                ' Holds each matching record's old +24 value.
                ReDim finalsize2(frames - 1)
                ReDim snl2(3)
                mhandle3 = FreeFile()
                FileOpen(mhandle3, filename1.Text, OpenMode.Binary)
                mhandlesize3 = LOF(mhandle3)
                If mhandlesize3 = 0 Then
                    FileClose(mhandle3)
                    MsgBox("Empty file")
                    Exit Sub
                End If
                ' Map bytes 8-11 are read again here, giving the current position for the bitmap
                ' data.
                FileGet(mhandle3, snl2, 9)
                FileClose(mhandle3)
                ReDim snlA2(3)
                snlA2(0) = Hex(snl2(3))
                snlA2(1) = Hex(snl2(2))
                snlA2(2) = Hex(snl2(1))
                snlA2(3) = Hex(snl2(0))
                For loopcmm4 = 0 To 3
                    If Len(snlA2(loopcmm4)) < 2 Then snlA2(loopcmm4) = "0" & snlA2(loopcmm4)
                Next loopcmm4
                snlsum2 = snlA2(0) & snlA2(1) & snlA2(2) & snlA2(3)
                templast2 = Convert.ToInt64(snlsum2, 16)
                For loopcounter3 = 0 To frames - 1
                    ' Records match on their +32 field, which is replaced with the ident bytes.
                    If mhandledata2(loopcounter3 * 48 + bitmapsize + 32) = type2dat(0) And mhandledata2(loopcounter3 * 48 + bitmapsize + 32 + 1) = type2dat(1) And mhandledata2(loopcounter3 * 48 + bitmapsize + 32 + 2) = type2dat(2) And mhandledata2(loopcounter3 * 48 + bitmapsize + 32 + 3) = type2dat(3) Then
                        mhandledata2(loopcounter3 * 48 + bitmapsize + 32) = typevalue2(0)
                        mhandledata2(loopcounter3 * 48 + bitmapsize + 33) = typevalue2(1)
                        mhandledata2(loopcounter3 * 48 + bitmapsize + 34) = typevalue2(2)
                        mhandledata2(loopcounter3 * 48 + bitmapsize + 35) = typevalue2(3)
                        ReDim tosum2(3)
                        ' Field +24..+27 is rebased in the same way as the sound +72 field: map
                        ' position plus distance from the first matched record.
                        tosum2(0) = Hex(mhandledata2(loopcounter3 * 48 + bitmapsize + 24))
                        tosum2(1) = Hex(mhandledata2(loopcounter3 * 48 + bitmapsize + 25))
                        tosum2(2) = Hex(mhandledata2(loopcounter3 * 48 + bitmapsize + 26))
                        tosum2(3) = Hex(mhandledata2(loopcounter3 * 48 + bitmapsize + 27))
                        For loopcmm5 = 0 To 3
                            If Len(tosum2(loopcmm5)) < 2 Then tosum2(loopcmm5) = "0" & tosum2(loopcmm5)
                        Next loopcmm5
                        graigsum2 = tosum2(3) & tosum2(2) & tosum2(1) & tosum2(0)
                        finalsize2(address3) = Convert.ToInt64(graigsum2, 16)
                        address3 = address3 + 1
                        ' sizedif2 keeps the running difference from the first matched value, as
                        ' sizedif does for sound.
                        If address3 > 1 Then sizedif2 = sizedif2 + (finalsize2(address3 - 1) - finalsize2(address3 - 2)) Else sizedif2 = 0
                        temp6 = sizedif2 + templast2
                        temp7 = Hex(temp6)
                        Do While Len(temp7) < 8
                            temp7 = "0" & temp7
                        Loop
                        ReDim graiga3(3)
                        graiga3(0) = Mid(temp7, 7, 2)
                        graiga3(1) = Mid(temp7, 5, 2)
                        graiga3(2) = Mid(temp7, 3, 2)
                        graiga3(3) = Mid(temp7, 1, 2)
                        ReDim bleh2(3)
                        bleh2(0) = CByte(Convert.ToInt64(graiga3(0), 16))
                        bleh2(1) = CByte(Convert.ToInt64(graiga3(1), 16))
                        bleh2(2) = CByte(Convert.ToInt64(graiga3(2), 16))
                        bleh2(3) = CByte(Convert.ToInt64(graiga3(3), 16))
                        mhandledata2(loopcounter3 * 48 + bitmapsize + 24) = bleh2(0)
                        mhandledata2(loopcounter3 * 48 + bitmapsize + 25) = bleh2(1)
                        mhandledata2(loopcounter3 * 48 + bitmapsize + 26) = bleh2(2)
                        mhandledata2(loopcounter3 * 48 + bitmapsize + 27) = bleh2(3)
                        ' Here lastsize comes from the full 32-bit little-endian field at
                        ' +28..+31, each byte padded.
                        ReDim TAVC(3)
                        TAVC(0) = Hex(mhandledata2(loopcounter3 * 48 + bitmapsize + 28))
                        TAVC(1) = Hex(mhandledata2(loopcounter3 * 48 + bitmapsize + 29))
                        TAVC(2) = Hex(mhandledata2(loopcounter3 * 48 + bitmapsize + 30))
                        TAVC(3) = Hex(mhandledata2(loopcounter3 * 48 + bitmapsize + 31))
                        For loopcmm6 = 0 To 3
                            If Len(TAVC(loopcmm6)) < 2 Then TAVC(loopcmm6) = "0" & TAVC(loopcmm6)
                        Next loopcmm6
                        ' TAVC is reused with four slots; the join from 3 down to 0 reads the
                        ' value little-endian.
                        TAVC2 = TAVC(3) & TAVC(2) & TAVC(1) & TAVC(0)
                        lastsize = Convert.ToInt64(TAVC2, 16)
                    End If
                Next loopcounter3
                address3 = address3 - 1
                highestoffset2 = finalsize2(address3) - finalsize2(0) + lastsize
                mhandle3 = FreeFile()
                ' The .rdat file is read again for the bitmap data.
                FileOpen(mhandle3, structualreference, OpenMode.Binary)
                mhandlesize3 = LOF(mhandle3)
                If mhandlesize3 = 0 Then
                    FileClose(mhandle3)
                    MsgBox("Empty file")
                    Exit Sub
                End If
                ReDim verdata2(mhandlesize3 - 1)
                FileGet(mhandle3, verdata2, 1)
                FileClose(mhandle3)
                ' The new value for bytes 8-11 is the old position plus the .rdat length.
                lastsizef3 = templast2 + mhandlesize3
                lastsizef4 = Hex(lastsizef3)
                Do While Len(lastsizef4) < 8
                    lastsizef4 = "0" & lastsizef4
                Loop
                ReDim graiga4(3)
                graiga4(0) = Mid(lastsizef4, 7, 2)
                graiga4(1) = Mid(lastsizef4, 5, 2)
                graiga4(2) = Mid(lastsizef4, 3, 2)
                graiga4(3) = Mid(lastsizef4, 1, 2)
                ReDim yow2(3)
                yow2(0) = CByte(Convert.ToInt64(graiga4(0), 16))
                yow2(1) = CByte(Convert.ToInt64(graiga4(1), 16))
                yow2(2) = CByte(Convert.ToInt64(graiga4(2), 16))
                yow2(3) = CByte(Convert.ToInt64(graiga4(3), 16))
                ADF2 = FreeFile()
                FileOpen(ADF2, filename1.Text, OpenMode.Binary, OpenAccess.Write)
                ' The raw data goes at templast2, the position read above.
                FilePut(CInt(ADF2), verdata2, CInt(templast2) + 1)
                ' The header field at bytes 8-11 is updated last.
                FilePut(CInt(ADF2), yow2, 9)
                FileClose(ADF2)
            End If

            'inject model raw data
            If injectmodel = 1 Then
                ' Model path: loads the source index and vertex data, reads the target model's
                ' layout from the map, checks room, re-points both sides, then writes everything
                ' in one open.
                address1 = 0
                ReDim caloffset(3)
                ReDim sourceindexoffsets(5000)
                ReDim sourcestructpointers(5000)
                ' The record area runs from reflextivebitmap to type2_2, e.g. 0x140 to 0x278 is
                ' 312 bytes, or 3 records of 104 bytes.
                chunkbytes = type2_2 - reflextivebitmap
                chunkcount = chunkbytes / 104
                firstdone = 0
                ReDim sourceindexsizes(5000)
                sourcestructcount = 0
                chunkindex = 0
                ' chunkindex and sourcestructcount advance together, so both equal the record
                ' count after the loop.
                For chunkloop = 0 To chunkcount - 1
                    caloffset(0) = Hex(mhandledata2(reflextivebitmap + chunkindex * 104 + 79))
                    caloffset(1) = Hex(mhandledata2(reflextivebitmap + chunkindex * 104 + 78))
                    caloffset(2) = Hex(mhandledata2(reflextivebitmap + chunkindex * 104 + 77))
                    caloffset(3) = Hex(mhandledata2(reflextivebitmap + chunkindex * 104 + 76))
                    For padloop = 0 To 3
                        If Len(caloffset(padloop)) < 2 Then caloffset(padloop) = "0" & caloffset(padloop)
                    Next padloop
                    indexhex = caloffset(0) & caloffset(1) & caloffset(2) & caloffset(3)
                    ' Only metaheaderloc is subtracted from the +76 pointer, giving values that
                    ' are compared with each other to size the index data.
                    indexoffset = Convert.ToInt64(indexhex, 16) - metaheaderloc
                    sourceindexoffsets(chunkindex) = indexoffset
                    chunkindex = chunkindex + 1
                    sourcestructcount = sourcestructcount + 1
                Next chunkloop
                For pointerloop = 0 To sourcestructcount - 1
                    ' Only fields at +100 whose top byte is 0x80 or 0x81 are read.
                    If Hex(mhandledata2(reflextivebitmap + pointerloop * 104 + 103)) = "80" Or Hex(mhandledata2(reflextivebitmap + pointerloop * 104 + 103)) = "81" Then
                        caloffset(0) = Hex(mhandledata2(reflextivebitmap + pointerloop * 104 + 103))
                        caloffset(1) = Hex(mhandledata2(reflextivebitmap + pointerloop * 104 + 102))
                        caloffset(2) = Hex(mhandledata2(reflextivebitmap + pointerloop * 104 + 101))
                        caloffset(3) = Hex(mhandledata2(reflextivebitmap + pointerloop * 104 + 100))
                        For padloop = 0 To 3
                            If Len(caloffset(padloop)) < 2 Then caloffset(padloop) = "0" & caloffset(padloop)
                        Next padloop
                        pointerhex = caloffset(0) & caloffset(1) & caloffset(2) & caloffset(3)
                        ' As with the index pointers, only metaheaderloc is subtracted.
                        pointeroffset = Convert.ToInt64(pointerhex, 16) - metaheaderloc
                        sourcestructpointers(pointerloop) = pointeroffset
                    End If
                Next pointerloop
                ' The array is one longer than the record count; the last used slot is filled by
                ' the first pass of the vertex-size loop.
                ReDim sourcevertexsizes(sourcestructcount)
                sourceindexsize = 0
                ReDim sizebytes(1)
                ' Index sizes: the first record's size comes from a 16-bit count, and each later
                ' record's size is the previous offset minus its own.
                For sizeloop = 0 To sourcestructcount - 1
                    ' The first pass reads the count from record 0's +72.
                    If firstdone = 0 Then
                        sizebytes(0) = Hex(mhandledata2(reflextivebitmap + 72))
                        sizebytes(1) = Hex(mhandledata2(reflextivebitmap + 73))
                        If Len(sizebytes(0)) < 2 Then sizebytes(0) = "0" & sizebytes(0)
                        chunksize = sizebytes(1) & sizebytes(0)
                        ' E.g. 0x0064 = 100 gives 100 * 2 + 10 = 210 bytes.
                        chunksize = Convert.ToInt64(chunksize, 16) * 2 + 10
                        firstdone = 1
                        sourceindexsizes(sizeloop) = chunksize
                        sourceindexsize = sourceindexsize + chunksize
                    Else
                        ' Later records sit at lower offsets, so previous minus current is that
                        ' record's size; an offset of 0x5200 after 0x5300 gives 256.
                        indexsizediff = sourceindexoffsets(sizeloop - 1) - sourceindexoffsets(sizeloop)
                        sourceindexsizes(sizeloop) = indexsizediff
                        sourceindexsize = sourceindexsize + indexsizediff
                    End If
                Next sizeloop
                ' The buffer is the summed size, so exactly that many bytes are read from the
                ' start of the .idat file.
                ReDim sourceindexdata(sourceindexsize - 1)
                ihandle = FreeFile()
                FileOpen(ihandle, structuresize, OpenMode.Binary)
                isize = LOF(ihandle)
                If isize = 0 Then
                    FileClose(ihandle)
                    MsgBox("Empty file")
                    Exit Sub
                End If
                ' If .idat is shorter than the summed size, the tail of the buffer stays zero.
                FileGet(ihandle, sourceindexdata, 1)
                FileClose(ihandle)
                ReDim sourcevertexoffsets(sourcestructcount)
                ' Each source record's vertex offset comes from bytes 4-7 of the matching 12-byte
                ' .intv record, read little-endian.
                For vertexloop = 0 To sourcestructcount - 1
                    caloffset(0) = Hex(size2offset(vertexloop * 12 + 7))
                    caloffset(1) = Hex(size2offset(vertexloop * 12 + 6))
                    caloffset(2) = Hex(size2offset(vertexloop * 12 + 5))
                    caloffset(3) = Hex(size2offset(vertexloop * 12 + 4))
                    For padloop = 0 To 3
                        If Len(caloffset(padloop)) < 2 Then caloffset(padloop) = "0" & caloffset(padloop)
                    Next padloop
                    vertexhex = caloffset(0) & caloffset(1) & caloffset(2) & caloffset(3)
                    ' Only metaheaderloc is subtracted, which leaves the offsets comparable with
                    ' each other.
                    vertexoffset = Convert.ToInt64(vertexhex, 16) - metaheaderloc
                    sourcevertexoffsets(vertexloop) = vertexoffset
                Next vertexloop
                firstdone = 0
                sourcevertexsize = 0
                ' Vertex sizes run the other way: offsets grow from record to record.
                For sizeloop = 0 To sourcestructcount - 1
                    If firstdone = 0 Then
                        sizebytes(0) = Hex(mhandledata2(reflextivebitmap + 88))
                        sizebytes(1) = Hex(mhandledata2(reflextivebitmap + 89))
                        If Len(sizebytes(0)) < 2 Then sizebytes(0) = "0" & sizebytes(0)
                        chunksize = sizebytes(1) & sizebytes(0)
                        ' E.g. a 16-bit count of 0x0010 gives 16 * 32 = 512 bytes.
                        chunksize = Convert.ToInt64(chunksize, 16) * 32
                        firstdone = 1
                        ' The count-based size goes to the last record, and the later passes fill
                        ' slots 0 to n-2.
                        sourcevertexsizes(sourcestructcount - 1) = chunksize
                        sourcevertexsize = sourcevertexsize + chunksize
                    Else
                        ' Each gap between neighbouring vertex offsets becomes the earlier
                        ' record's size, e.g. 0x8200 - 0x8000 = 512 for slot 0.
                        vertexsizediff = sourcevertexoffsets(sizeloop) - sourcevertexoffsets(sizeloop - 1)
                        sourcevertexsizes(sizeloop - 1) = vertexsizediff
                        sourcevertexsize = sourcevertexsize + vertexsizediff
                    End If
                Next sizeloop
                ' Exactly the summed vertex size is read from the start of the .vdat file.
                ReDim sourcevertexdata(sourcevertexsize - 1)
                vhandle = FreeFile()
                FileOpen(vhandle, vertexsize, OpenMode.Binary)
                vsize = LOF(vhandle)
                If vsize = 0 Then
                    FileClose(vhandle)
                    MsgBox("Empty file")
                    Exit Sub
                End If
                FileGet(vhandle, sourcevertexdata, 1)
                FileClose(vhandle)

                'read the meta that gets overwritten
                targetoffset = Convert.ToInt64(offset.Text, 16)
                ' Same hex value as selectedmeta, parsed again for the target reads and writes.
                targethandle = FreeFile()
                FileOpen(targethandle, filename1.Text, OpenMode.Binary)
                targetsize = LOF(targethandle)
                ' The buffer matches the target entry size from metasize.Text.
                ReDim targetmeta(metasizeval - 1)
                If targetsize = 0 Then
                    FileClose(targethandle)
                    MsgBox("Empty file")
                    Exit Sub
                End If
                ' Reads the entry as it is now in the map, before any change to it.
                FileGet(targethandle, targetmeta, targetoffset + 1)
                FileClose(targethandle)
                ReDim targetpointerlocations(5000)
                ReDim targetpointervalues(5000)
                ' The same pointer test as the source scan, run over the target entry.
                For loopcounter = 1 To metasizeval / 4 - 1
                    If (Hex(targetmeta(loopcounter * 4 + 3)) = "80" Or Hex(targetmeta(loopcounter * 4 + 3)) = "81") AndAlso (targetmeta(loopcounter * 4 - 1) = 0 And targetmeta(loopcounter * 4 - 2) = 0 And targetmeta(loopcounter * 4 - 3) = 0 And targetmeta(loopcounter * 4 - 4) > 0) Then
                        caloffset(0) = Hex(targetmeta(loopcounter * 4 + 3))
                        caloffset(1) = Hex(targetmeta(loopcounter * 4 + 2))
                        caloffset(2) = Hex(targetmeta(loopcounter * 4 + 1))
                        caloffset(3) = Hex(targetmeta(loopcounter * 4 + 0))
                        For padloop2 = 0 To 3
                            If Len(caloffset(padloop2)) < 2 Then caloffset(padloop2) = "0" & caloffset(padloop2)
                        Next padloop2
                        targethex = caloffset(0) & caloffset(1) & caloffset(2) & caloffset(3)
                        ' The reverse of the rebase: mapmagic and the target offset are
                        ' taken off, giving offsets relative to the target entry.
                        targetoffsetvalue = Convert.ToInt64(targethex, 16) - mapmagic - targetoffset
                        targetpointerlocations(targetpointercount) = loopcounter * 4
                        targetpointervalues(targetpointercount) = targetoffsetvalue
                        targetpointercount = targetpointercount + 1
                    End If
                Next loopcounter
                ReDim caloffset(3)
                targetreflexive = 0
                ReDim targetindexoffsets(5000)
                ReDim targetstructpointers(5000)
                ' The target record area is found by the same rule as the source: the first
                ' pointer located past the first pointer's value, with entries 3/4 or 2/3.
                For address1 = 0 To targetpointercount - 1
                    ' Here the end is taken straight from the next table entry's entry-relative
                    ' value.
                    If targetpointerlocations(address1) > targetpointervalues(0) Then
                        If address1 = 5 Then
                            targetreflexive = targetpointervalues(3)
                            targetreflexiveend = targetpointervalues(4)
                            Exit For
                        Else
                            targetreflexive = targetpointervalues(2)
                            targetreflexiveend = targetpointervalues(3)
                            Exit For
                        End If
                    End If
                Next address1
                ' The pointer at +40..+43 is read little-endian, then made entry-relative by
                ' taking off mapmagic and the target offset.
                caloffset(0) = Hex(targetmeta(targetreflexive + 43))
                caloffset(1) = Hex(targetmeta(targetreflexive + 42))
                caloffset(2) = Hex(targetmeta(targetreflexive + 41))
                caloffset(3) = Hex(targetmeta(targetreflexive + 40))
                For padloop3 = 0 To 3
                    If Len(caloffset(padloop3)) < 2 Then caloffset(padloop3) = "0" & caloffset(padloop3)
                Next padloop3
                targetreflexivehex = caloffset(0) & caloffset(1) & caloffset(2) & caloffset(3)
                reflexiveraw = Convert.ToInt64(targetreflexivehex, 16)
                targetreflexivecalc = reflexiveraw - mapmagic - targetoffset
                targetreflexive = targetreflexivecalc
                ' The same 104-byte record count, now for the target, e.g. 208 bytes gives 2
                ' records.
                chunkbytes = targetreflexiveend - targetreflexive
                chunkcount = chunkbytes / 104
                firstdone = 0
                ReDim targetindexsizes(5000)
                targetstructcount = 0
                chunkindex = 0
                For chunkloop = 0 To chunkcount - 1
                    caloffset(0) = Hex(targetmeta(targetreflexive + chunkindex * 104 + 79))
                    caloffset(1) = Hex(targetmeta(targetreflexive + chunkindex * 104 + 78))
                    caloffset(2) = Hex(targetmeta(targetreflexive + chunkindex * 104 + 77))
                    caloffset(3) = Hex(targetmeta(targetreflexive + chunkindex * 104 + 76))
                    For padloop = 0 To 3
                        If Len(caloffset(padloop)) < 2 Then caloffset(padloop) = "0" & caloffset(padloop)
                    Next padloop
                    targetindexhex = caloffset(0) & caloffset(1) & caloffset(2) & caloffset(3)
                    ' Target index offsets keep map file form (only mapmagic is taken off),
                    ' so they serve directly as file positions.
                    targetindexoffset = Convert.ToInt64(targetindexhex, 16) - mapmagic
                    ' Target index offsets are stored in record order.
                    targetindexoffsets(chunkindex) = targetindexoffset
                    chunkindex = chunkindex + 1
                    targetstructcount = targetstructcount + 1
                Next chunkloop
                For pointerloop = 0 To targetstructcount - 1
                    If Hex(targetmeta(targetreflexive + pointerloop * 104 + 103)) = "80" Or Hex(targetmeta(targetreflexive + pointerloop * 104 + 103)) = "81" Then
                        caloffset(0) = Hex(targetmeta(targetreflexive + pointerloop * 104 + 103))
                        caloffset(1) = Hex(targetmeta(targetreflexive + pointerloop * 104 + 102))
                        caloffset(2) = Hex(targetmeta(targetreflexive + pointerloop * 104 + 101))
                        caloffset(3) = Hex(targetmeta(targetreflexive + pointerloop * 104 + 100))
                        For padloop = 0 To 3
                            If Len(caloffset(padloop)) < 2 Then caloffset(padloop) = "0" & caloffset(padloop)
                        Next padloop
                        targetpointerhex = caloffset(0) & caloffset(1) & caloffset(2) & caloffset(3)
                        ' The +100 pointers of the target records, as map positions, locate the
                        ' target's 12-byte record blocks.
                        targetpointeroffset = Convert.ToInt64(targetpointerhex, 16) - mapmagic
                        targetstructpointers(pointerloop) = targetpointeroffset
                    End If
                Next pointerloop
                ' As on the source side, the array is one longer than the record count.
                ReDim targetvertexsizes(targetstructcount)
                targetindexsize = 0
                ' Same size rule as the source: count at +72 times 2 plus 10 for the first record,
                ' then previous offset minus current.
                For sizeloop = 0 To targetstructcount - 1
                    If firstdone = 0 Then
                        sizebytes(0) = Hex(targetmeta(targetreflexive + 72))
                        sizebytes(1) = Hex(targetmeta(targetreflexive + 73))
                        If Len(sizebytes(0)) < 2 Then sizebytes(0) = "0" & sizebytes(0)
                        chunksize = sizebytes(1) & sizebytes(0)
                        chunksize = Convert.ToInt64(chunksize, 16) * 2 + 10
                        firstdone = 1
                        targetindexsizes(sizeloop) = chunksize
                        targetindexsize = targetindexsize + chunksize
                    Else
                        targetindexdiff = targetindexoffsets(sizeloop - 1) - targetindexoffsets(sizeloop)
                        targetindexsizes(sizeloop) = targetindexdiff
                        targetindexsize = targetindexsize + targetindexdiff
                    End If
                Next sizeloop
                ' With offsets falling from record to record, the last record's offset is the
                ' lowest, so the whole target index area is read from there.
                ReDim targetindexdata(targetindexsize)
                ' The 12-byte records for all target records are read from the last record's +100
                ' pointer.
                ReDim targetstructdata(targetstructcount * 12)
                ihandle = FreeFile()
                FileOpen(ihandle, filename1.Text, OpenMode.Binary)
                isize = LOF(ihandle)
                If isize = 0 Then
                    FileClose(ihandle)
                    MsgBox("Empty file")
                    Exit Sub
                End If
                ' Positions are 1-based, so one is added to each map position.
                FileGet(ihandle, targetindexdata, targetindexoffsets(targetstructcount - 1) + 1)
                FileGet(ihandle, targetstructdata, targetstructpointers(targetstructcount - 1) + 1)
                FileClose(ihandle)
                ReDim targetvertexoffsets(targetstructcount)
                ' Each 12-byte record holds a vertex pointer in bytes 4-7, read little-endian,
                ' with mapmagic taken off to get map positions.
                For vertexloop = 0 To targetstructcount - 1
                    caloffset(0) = Hex(targetstructdata(vertexloop * 12 + 7))
                    caloffset(1) = Hex(targetstructdata(vertexloop * 12 + 6))
                    caloffset(2) = Hex(targetstructdata(vertexloop * 12 + 5))
                    caloffset(3) = Hex(targetstructdata(vertexloop * 12 + 4))
                    For padloop = 0 To 3
                        If Len(caloffset(padloop)) < 2 Then caloffset(padloop) = "0" & caloffset(padloop)
                    Next padloop
                    targetvertexhex = caloffset(0) & caloffset(1) & caloffset(2) & caloffset(3)
                    targetvertexoffset = Convert.ToInt64(targetvertexhex, 16) - mapmagic
                    targetvertexoffsets(vertexloop) = targetvertexoffset
                Next vertexloop
                firstdone = 0
                targetvertexsize = 0
                ' Same vertex-size rule as the source, using the count at +88 times 32.
                For sizeloop = 0 To targetstructcount - 1
                    If firstdone = 0 Then
                        sizebytes(0) = Hex(targetmeta(targetreflexive + 88))
                        sizebytes(1) = Hex(targetmeta(targetreflexive + 89))
                        If Len(sizebytes(0)) < 2 Then sizebytes(0) = "0" & sizebytes(0)
                        chunksize = sizebytes(1) & sizebytes(0)
                        chunksize = Convert.ToInt64(chunksize, 16) * 32
                        firstdone = 1
                        ' The count-based size fills the last target slot.
                        targetvertexsizes(targetstructcount - 1) = chunksize
                        targetvertexsize = targetvertexsize + chunksize
                    Else
                        targetvertexdiff = targetvertexoffsets(sizeloop) - targetvertexoffsets(sizeloop - 1)
                        targetvertexsizes(sizeloop - 1) = targetvertexdiff
                        targetvertexsize = targetvertexsize + targetvertexdiff
                    End If
                Next sizeloop
                ' The target vertex data is sized from the summed sizes.
                ReDim targetvertexdata(targetvertexsize - 1)
                vhandle = FreeFile()
                FileOpen(vhandle, filename1.Text, OpenMode.Binary)
                vsize = LOF(vhandle)
                If vsize = 0 Then
                    FileClose(vhandle)
                    MsgBox("Empty file")
                    Exit Sub
                End If
                ' The read starts at the first record's vertex offset, the lowest one since
                ' offsets rise.
                FileGet(vhandle, targetvertexdata, targetvertexoffsets(0) + 1)
                FileClose(vhandle)

                ' skipmetacheck and skiprawcheck are not set in this handler, so they compare
                ' equal to 0 and every check runs.
                notenoughroom = 0
                ' On this path the type name is "mode", so the sound and bitmap branches were
                ' skipped and nothing has been written yet when a check fails.
                If skipmetacheck = 0 And metadifference > Val(metasize.Text) Then
                    MsgBox("Not enough room for meta. Choose another meta to overwrite.")
                    notenoughroom = 1
                End If
                ' Every failed check shows its own message before the single exit below.
                If sourceindexsize > targetindexsize And skiprawcheck = 0 Then
                    MsgBox("Not enough room for indices. Choose another model to overwrite.")
                    notenoughroom = 1
                End If
                If sourcevertexsize > targetvertexsize And skiprawcheck = 0 Then
                    MsgBox("Not enough room for vertices. Choose another model to overwrite.")
                    notenoughroom = 1
                End If
                ' Same as comparing the counts directly: the source needs no more records than the
                ' target has.
                If sourcestructcount - 1 > targetstructcount - 1 And skiprawcheck = 0 Then
                    MsgBox("Not enough structures to overwrite. Choose another model to overwrite.")
                    notenoughroom = 1
                End If
                ' Any shortfall stops the inject with the map file unchanged.
                If notenoughroom = 1 Then Exit Sub

                'new index offsets
                offsetsum = 0
                ' New index offsets are assigned from the last source record back to the first.
                reversestruct = sourcestructcount - 1
                ' Holds each source record's new index pointer as hex text.
                ReDim indexoffsethex(sourcestructcount - 1)
                indexflag = 0
                ' indexflag stays 0, so every pass computes a new offset.
                For structloop = 0 To sourcestructcount - 1
                    If indexflag = 0 Then
                        ' The last source record gets the target's lowest index offset, and each
                        ' earlier one follows after the sizes already placed.
                        newindexoffset = targetindexoffsets(targetstructcount - 1) + offsetsum
                        ' Example: base 0x5000, source sizes 210, 150, 120 for records 0 to 2 give
                        ' record 2 at 0x5000, record 1 at 0x5078 and record 0 at 0x510E, each with
                        ' mapmagic added before conversion.
                        newoffsetvalue = newindexoffset + mapmagic
                        newoffsethex2 = Hex(newoffsetvalue)
                        ' The size used is that of the record just placed, so the next earlier
                        ' record starts right after it.
                        offsetsum = offsetsum + sourceindexsizes(reversestruct)
                    End If
                    ' Stored by source record index so the next loop can read them forward.
                    indexoffsethex(reversestruct) = newoffsethex2
                    reversestruct = reversestruct - 1
                Next structloop
                ' Collects the +80 pointers of the last sourcestructcount target records.
                ReDim targetstructoffsets(sourcestructcount - 1)
                targetstruct = targetstructcount - 1
                ' E.g. 5 target and 3 source records give a difference of 2.
                structdifference = (targetstructcount - 1) - (sourcestructcount - 1)
                For structloop = 0 To sourcestructcount - 1
                    ' Each new index pointer is split into bytes from its last pair back to its
                    ' first and stored little-endian at the source record's +76.
                    caloffset(0) = Convert.ToInt64(Mid(indexoffsethex(structloop), 7, 2), 16)
                    caloffset(1) = Convert.ToInt64(Mid(indexoffsethex(structloop), 5, 2), 16)
                    caloffset(2) = Convert.ToInt64(Mid(indexoffsethex(structloop), 3, 2), 16)
                    caloffset(3) = Convert.ToInt64(Mid(indexoffsethex(structloop), 1, 2), 16)
                    ' Source record structloop gets its new index pointer here.
                    mhandledata2(reflextivebitmap + structloop * 104 + 76) = caloffset(0)
                    mhandledata2(reflextivebitmap + structloop * 104 + 77) = caloffset(1)
                    mhandledata2(reflextivebitmap + structloop * 104 + 78) = caloffset(2)
                    mhandledata2(reflextivebitmap + structloop * 104 + 79) = caloffset(3)
                    ' The target records are walked from the last one down, reading their +80
                    ' field little-endian.
                    caloffset(0) = Hex(targetmeta(targetreflexive + targetstruct * 104 + 83))
                    caloffset(1) = Hex(targetmeta(targetreflexive + targetstruct * 104 + 82))
                    caloffset(2) = Hex(targetmeta(targetreflexive + targetstruct * 104 + 81))
                    caloffset(3) = Hex(targetmeta(targetreflexive + targetstruct * 104 + 80))
                    For padloop = 0 To 3
                        If Len(caloffset(padloop)) < 2 Then caloffset(padloop) = "0" & caloffset(padloop)
                    Next padloop
                    targetstructhex = caloffset(0) & caloffset(1) & caloffset(2) & caloffset(3)
                    ' mapmagic is taken off, leaving map positions.
                    targetstructoffset = Convert.ToInt64(targetstructhex, 16) - mapmagic
                    ' With 5 target and 3 source records, target records 4, 3 and 2 fill slots 2,
                    ' 1 and 0.
                    targetstructoffsets(targetstruct - structdifference) = targetstructoffset
                    targetstruct = targetstruct - 1
                Next structloop
                ' The 12-byte block is read from the +80 pointer of the last target record.
                ReDim targetstructblock(targetstructcount * 12)
                ihandle = FreeFile()
                FileOpen(ihandle, filename1.Text, OpenMode.Binary)
                isize = LOF(ihandle)
                If isize = 0 Then
                    FileClose(ihandle)
                    MsgBox("Empty file")
                    Exit Sub
                End If
                ' Slot sourcestructcount - 1 holds that last target record's position.
                FileGet(ihandle, targetstructblock, targetstructoffsets(sourcestructcount - 1) + 1)
                FileClose(ihandle)
                ' Both indexes start at the last source record and fall together.
                sourcestruct = sourcestructcount - 1
                targetstructindex = sourcestructcount - 1
                ' Walks the source entries from last to first. Each new index pointer goes
                ' into bytes 4-7 of a 12-byte record in the target block, and the source
                ' entry's +80 is pointed at that target record in pointer form (plus
                ' mapmagic).
                For structloop2 = 0 To sourcestructcount - 1
                    indexoffsetstring = indexoffsethex(sourcestruct)
                    ' Val with "&H" parses each pair as hex, like Convert.ToInt64 does elsewhere.
                    caloffset(0) = Val("&H" & Mid(indexoffsetstring, 7, 2))
                    caloffset(1) = Val("&H" & Mid(indexoffsetstring, 5, 2))
                    caloffset(2) = Val("&H" & Mid(indexoffsetstring, 3, 2))
                    caloffset(3) = Val("&H" & Mid(indexoffsetstring, 1, 2))
                    ' The room check above ensures the source has no more records than the target,
                    ' so each pass writes here.
                    If structloop2 < targetstructcount Then
                        targetstructblock(structloop2 * 12 + 4) = caloffset(0)
                        targetstructblock(structloop2 * 12 + 5) = caloffset(1)
                        targetstructblock(structloop2 * 12 + 6) = caloffset(2)
                        targetstructblock(structloop2 * 12 + 7) = caloffset(3)
                        ' The pointer put into source record +80 is the target position from slot
                        ' targetstructindex, with mapmagic added back.
                        indexstructpointer = targetstructoffsets(targetstructindex) + mapmagic
                        targetstructindex = targetstructindex - 1
                    End If
                    ' Converted to little-endian bytes for the source record.
                    structpointerhex = Hex(indexstructpointer)
                    caloffset(0) = Convert.ToInt64(Mid(structpointerhex, 7, 2), 16)
                    caloffset(1) = Convert.ToInt64(Mid(structpointerhex, 5, 2), 16)
                    caloffset(2) = Convert.ToInt64(Mid(structpointerhex, 3, 2), 16)
                    caloffset(3) = Convert.ToInt64(Mid(structpointerhex, 1, 2), 16)
                    ' This overwrites the +80 field of source record sourcestruct.
                    mhandledata2(reflextivebitmap + sourcestruct * 104 + 80) = caloffset(0)
                    mhandledata2(reflextivebitmap + sourcestruct * 104 + 81) = caloffset(1)
                    mhandledata2(reflextivebitmap + sourcestruct * 104 + 82) = caloffset(2)
                    mhandledata2(reflextivebitmap + sourcestruct * 104 + 83) = caloffset(3)
                    sourcestruct = sourcestruct - 1
                Next structloop2

                'new vertex offsets
                ReDim targetstructblock2(targetstructcount * 12)
                ihandle = FreeFile()
                FileOpen(ihandle, filename1.Text, OpenMode.Binary)
                isize = LOF(ihandle)
                If isize = 0 Then
                    FileClose(ihandle)
                    MsgBox("Empty file")
                    Exit Sub
                End If
                ' The second 12-byte block is read from the +100 pointer of the last target
                ' record, the same place as the earlier targetstructdata read.
                FileGet(ihandle, targetstructblock2, targetstructpointers(targetstructcount - 1) + 1)
                FileClose(ihandle)
                ' New vertex pointers are assigned forward from the lowest target vertex offset.
                ReDim vertexoffsetvalues(sourcestructcount - 1)
                offsetsum = 0
                vertexflag = 0
                For structloop = 0 To sourcestructcount - 1
                    If vertexflag = 0 Then
                        ' vertexflag stays 0, so each pass computes its offset.
                        newvertexoffset = targetvertexoffsets(0) + offsetsum
                        newoffsetvalue = newvertexoffset + mapmagic
                        ' E.g. base 0x8000 with sizes 512 and 1024 gives 0x8000 then 0x8200, each
                        ' plus mapmagic.
                        offsetsum = offsetsum + sourcevertexsizes(structloop)
                    End If
                    ' Stored as numbers and converted to hex in the next loop.
                    vertexoffsetvalues(structloop) = newoffsetvalue
                Next structloop
                ' Val of the count is taken so the starting index is numeric.
                reversestruct2 = Val(sourcestructcount) - 1
                ' All of these vertex pointers are based on the last target record's +100 pointer.
                lastpointerstruct = targetstructcount - 1
                structpointeradvance = 0
                ' Block record k gets vertex pointer k in bytes 4-7, and source record n-1-k is
                ' pointed at block record k.
                For structloop3 = 0 To sourcestructcount - 1
                    vertexoffsethex = Hex(vertexoffsetvalues(structloop3))
                    caloffset(0) = Convert.ToInt64(Mid(vertexoffsethex, 7, 2), 16)
                    caloffset(1) = Convert.ToInt64(Mid(vertexoffsethex, 5, 2), 16)
                    caloffset(2) = Convert.ToInt64(Mid(vertexoffsethex, 3, 2), 16)
                    caloffset(3) = Convert.ToInt64(Mid(vertexoffsethex, 1, 2), 16)
                    ' As with the index loop, the room check keeps structloop3 below the target
                    ' count.
                    If structloop3 < targetstructcount Then
                        targetstructblock2(structloop3 * 12 + 4) = caloffset(0)
                        targetstructblock2(structloop3 * 12 + 5) = caloffset(1)
                        targetstructblock2(structloop3 * 12 + 6) = caloffset(2)
                        targetstructblock2(structloop3 * 12 + 7) = caloffset(3)
                        ' Each step moves 12 bytes, so the kth pointer is base + 12k + mapmagic,
                        ' e.g. base 0x9000 gives 0x9000, 0x900C and so on.
                        vertexstructpointer = targetstructpointers(lastpointerstruct) + structpointeradvance + mapmagic
                        structpointeradvance = structpointeradvance + 12
                        structpointerhex2 = Hex(vertexstructpointer)
                        caloffset(0) = Convert.ToInt64(Mid(structpointerhex2, 7, 2), 16)
                        caloffset(1) = Convert.ToInt64(Mid(structpointerhex2, 5, 2), 16)
                        caloffset(2) = Convert.ToInt64(Mid(structpointerhex2, 3, 2), 16)
                        caloffset(3) = Convert.ToInt64(Mid(structpointerhex2, 1, 2), 16)
                        ' The new pointer is stored little-endian at +100 of the source record
                        ' reversestruct2.
                        mhandledata2(reflextivebitmap + reversestruct2 * 104 + 100) = caloffset(0)
                        mhandledata2(reflextivebitmap + reversestruct2 * 104 + 101) = caloffset(1)
                        mhandledata2(reflextivebitmap + reversestruct2 * 104 + 102) = caloffset(2)
                        mhandledata2(reflextivebitmap + reversestruct2 * 104 + 103) = caloffset(3)
                        reversestruct2 = reversestruct2 - 1
                    End If
                Next structloop3

                ' The rewritten block goes to the target entry position.
                writeoffset = targetoffset
                outhandle = FreeFile()
                FileOpen(outhandle, filename1.Text, OpenMode.Binary, OpenAccess.Write)
                ' These positions are where the two 12-byte blocks were read, so the blocks go
                ' back in the same place.
                vertexstructoffset = targetstructpointers(targetstructcount - 1)
                indexstructoffset = targetstructoffsets(sourcestructcount - 1)
                ' Writes the edited block; the same bytes are written again at the end of the
                ' handler.
                FilePut(CInt(outhandle), mhandledata2, CInt(writeoffset) + 1)
                ' Source index data goes at the lowest target index offset, the start of the
                ' target index area.
                FilePut(CInt(outhandle), sourceindexdata, CInt(targetindexoffsets(targetstructcount - 1)) + 1)
                ' Source vertex data goes at the first, lowest target vertex offset.
                FilePut(CInt(outhandle), sourcevertexdata, CInt(targetvertexoffsets(0)) + 1)
                ' Writes back the block holding the new index pointers.
                FilePut(CInt(outhandle), targetstructblock, CInt(indexstructoffset) + 1)
                ' Writes back the block holding the new vertex pointers.
                FilePut(CInt(outhandle), targetstructblock2, CInt(vertexstructoffset) + 1)
                FileClose(outhandle)
            End If

            'load the meta extension if applicable
            extrameta = metasizeval - metadifference
            ' extrameta is the target size minus the block length; a new Byte array is all zeros,
            ' so this is the zero fill for the rest of the old entry.
            If extrameta > 0 Then
                ' E.g. a 1024-byte entry and an 800-byte block give 224 zero bytes.
                ReDim metadataextend(extrameta - 1)
            End If
            ADF3 = FreeFile()
            FileOpen(ADF3, filename1.Text, OpenMode.Binary, OpenAccess.Write)
            ' Every path writes the block here, so the sound and bitmap field changes reach the
            ' map through this write.
            FilePut(CInt(ADF3), mhandledata2, CInt(selectedmeta) + 1)
            If extrameta > 0 Then
                ' The zeros start right after the block, at selectedmeta plus its length.
                FilePut(CInt(ADF3), metadataextend, CInt(selectedmeta) + CInt(metadifference) + 1)
            End If
            FileClose(ADF3)

            ' The list is cleared before metaloader reloads it from the selected offset and size.
            ListBox1.Items.Clear()
            ' metaloader and checkdepend receive the target's offset and size, not the block's
            ' length.
            metaloader(selectedmeta, metasizeval)
            checkdepend(metasizeval)
            ' Reached only when no check or empty-file test has stopped the handler.
            MsgBox("Done")
        Else
            ' Shown when offset.Text is empty, before any file is opened.
            MsgBox("choose something to inject over punk.")
        End If
    End Sub

End Class
