' Exports one tag's metadata from the map file named in filename1 into a set of files that share
' the stem exportname. savemeta reads xsize bytes at xoffset into the form's meta array and writes
' a .txt report from the form's dependency and lone-ID lists. It then builds a .datx header and
' writes meta, or mod2's arrays for type 5, as .data. xtype picks the extra outputs: types 1 and 2
' write a .rdat, type 3 walks 104-byte entries in meta to pull raw blocks into .idat, .vdat and
' .intv, and type 4 adds a bsp magic to the header. Pointers found in meta become positions by
' taking off mapmagic, and also metaoffset when they point back into meta.
Imports System.IO

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' xtype selects the outputs from 1 to 6. Any other value leaves every flag at 0, so only the
    ''' report, .data and .datx are written. The parameters are untyped and bind late, so bspident
    ''' is compared with bsp.ident by value, and exportname is a path stem that each output
    ''' extension is appended to.
    ''' </summary>
    Function savemeta(ByVal xoffset, ByVal xsize, ByVal xtype, ByRef exportname, ByVal bspident)
        Dim rawout As Object = 0
        Dim loop1, loop2, tempwrite
        Dim bsptemp2
        Dim logicout As Object = 0
        Dim singleoffsetout As Object = 0
        Dim exportdllout As Object = 0
        Dim bitmapout As Object = 0
        Dim rdatout As Object = 0

        ' Only one flag can be set in a call, since xtype is tested against each value in turn.
        If xtype = 1 Then
            rawout = 1
        End If
        If xtype = 2 Then
            logicout = 1
        End If
        If xtype = 3 Then
            singleoffsetout = 1
        End If
        If xtype = 4 Then
            exportdllout = 1
        End If
        If xtype = 5 Then
            bitmapout = 1
        End If
        If xtype = 6 Then
            rdatout = 1
        End If

        ' Both arrays start as one element. tagblock is resized only for type 3, while outidat is
        ' written to .inti as it stands.
        Dim tagblock(0) As Byte
        Dim outidat(0) As Byte
        Dim metalength = xsize

        ' meta is form state, not a local, so the bytes read here stay in the form after the call
        ' returns. ReDim to xsize-1 gives exactly xsize bytes, which also sets how many bytes
        ' FileGet reads.
        ReDim meta(metalength - 1)
        Dim metaoffset = xoffset

        mhandle2 = FreeFile()
        FileOpen(mhandle2, filename1.Text, OpenMode.Binary)
        mhandlesize2 = LOF(mhandle2)
        ' An empty map stops the export before anything is deleted or written, so files from an
        ' earlier export stay in place.
        If mhandlesize2 = 0 Then
            FileClose(mhandle2)
            MsgBox("Empty file")
            Exit Function
        End If

        ' FileGet positions are 1-based, so the 0-based metaoffset gets +1.
        FileGet(mhandle2, meta, metaoffset + 1)
        FileClose(mhandle2)

        ' A nonzero showdepend or showlone skips the matching call, and the report below still
        ' lists whatever the form's lists hold.
        If showdepend = 0 Then
            checkdepend(xsize)
        End If
        If (rdatout = 1 Or exportdllout = 1) AndAlso showlone = 0 Then
            checkloneids(xsize)
        End If

        ' Binary mode opens without truncating, so the outputs of an earlier export to this name
        ' go first; less data written over one would keep its old tail.
        For Each ext In New String() {".data", ".datx", ".idat", ".vdat", ".inti", ".intv", ".rdat"}
            File.Delete(exportname + ext)
        Next
        ' FileMode.Create truncates an existing report, so the .txt needs no delete.
        Dim xtextfile As New FileStream(exportname + ".txt", FileMode.Create)
        Dim outreport As New StreamWriter(xtextfile)
        Dim reportline = ""

        For loop1 = 0 To dependcount - 1
            Dim dependtempx = depend(loop1)
            Dim dependsizetempx = dependname(loop1)

            ' Str puts a leading space before a non-negative number, and Trim removes it.
            reportline = "Dependency - 0x" & Trim(Str(dependtempx)) & " - " & dependtag(loop1) & " - " & dependsizetempx
            outreport.WriteLine(reportline)
        Next loop1

        ' Lone IDs are listed only for types 4 and 6, the same types that call checkloneids above.
        If rdatout = 1 Or exportdllout = 1 Then
            For loop1 = 0 To loneidcount - 1
                Dim loneidtempx = loneid(loop1)

                reportline = "Lone ID - 0x" & Trim(Str(loneidtempx)) & " - " & loneidtag(loop1) & " - " & loneidname(loop1)

                outreport.WriteLine(reportline)
            Next loop1
        End If
        outreport.Close()
        xtextfile.Close()

        ' magic1.Text is read as eight hex digits, two per byte, so bytes 0-3 keep the text's
        ' order.
        Dim magictemp = magic1.Text
        ' Hex gives no leading zeros, so the offset is padded to eight digits and split
        ' big-endian: 0x1A2B becomes 00001A2B, which gives bytes 00 00 1A 2B.
        Dim templength = Hex(metaoffset)
        Do Until Len(templength) >= 8
            templength = "0" + templength
        Loop
        Dim identtemp = this.name(selectedtag)
        ' Header layout: 0-3 magic1, 4-7 meta offset, 8-11 identbytes, 12-23 tag, 24-27 bsp magic
        ' (type 4 only, else zero), 28 on the name with one byte per character and no
        ' terminator.
        Dim magic(27 + Len(identtemp)) As Byte

        magic(0) = Convert.ToInt64(Mid(magictemp, 1, 2), 16)
        magic(1) = Convert.ToInt64(Mid(magictemp, 3, 2), 16)
        magic(2) = Convert.ToInt64(Mid(magictemp, 5, 2), 16)
        magic(3) = Convert.ToInt64(Mid(magictemp, 7, 2), 16)
        magic(4) = Convert.ToInt64(Mid(templength, 1, 2), 16)
        magic(5) = Convert.ToInt64(Mid(templength, 3, 2), 16)
        magic(6) = Convert.ToInt64(Mid(templength, 5, 2), 16)
        magic(7) = Convert.ToInt64(Mid(templength, 7, 2), 16)

        ' The four identbytes are copied unchanged.
        magic(8) = identbytes(0)
        magic(9) = identbytes(1)
        magic(10) = identbytes(2)
        magic(11) = identbytes(3)
        Dim tagtemp = this.fulltag(selectedtag)

        ' fulltag is read as 24 hex digits and written back to front, so the pair at characters
        ' 23-24 becomes byte 12 and the pair at 1-2 becomes byte 23.
        magic(12) = Convert.ToInt64(Mid(tagtemp, 23, 2), 16)
        magic(13) = Convert.ToInt64(Mid(tagtemp, 21, 2), 16)
        magic(14) = Convert.ToInt64(Mid(tagtemp, 19, 2), 16)
        magic(15) = Convert.ToInt64(Mid(tagtemp, 17, 2), 16)
        magic(16) = Convert.ToInt64(Mid(tagtemp, 15, 2), 16)
        magic(17) = Convert.ToInt64(Mid(tagtemp, 13, 2), 16)
        magic(18) = Convert.ToInt64(Mid(tagtemp, 11, 2), 16)
        magic(19) = Convert.ToInt64(Mid(tagtemp, 9, 2), 16)
        magic(20) = Convert.ToInt64(Mid(tagtemp, 7, 2), 16)
        magic(21) = Convert.ToInt64(Mid(tagtemp, 5, 2), 16)
        magic(22) = Convert.ToInt64(Mid(tagtemp, 3, 2), 16)
        magic(23) = Convert.ToInt64(Mid(tagtemp, 1, 2), 16)
        ' The bsp entry is found by matching bspident against bsp.ident. Its magic is padded to
        ' eight hex digits and stored big-endian like the offset. Other types leave bytes 24-27 at
        ' zero from the array's creation.
        If exportdllout = 1 Then
            For loop1 = 0 To bsp.count - 1
                If bspident = bsp.ident(loop1) Then
                    bsptemp2 = Hex(bsp.magic(loop1))
                    Exit For
                End If
            Next loop1
            Do Until Len(bsptemp2) >= 8
                bsptemp2 = "0" + bsptemp2
            Loop
            magic(24) = Convert.ToInt64(Mid(bsptemp2, 1, 2), 16)
            magic(25) = Convert.ToInt64(Mid(bsptemp2, 3, 2), 16)
            magic(26) = Convert.ToInt64(Mid(bsptemp2, 5, 2), 16)
            magic(27) = Convert.ToInt64(Mid(bsptemp2, 7, 2), 16)
        End If

        ' Asc gives each character's code and Val passes that number through, so each character
        ' takes one byte.
        For loop1 = 1 To Len(identtemp)
            magic(28 + loop1 - 1) = Val(Asc(Mid(identtemp, loop1, 1)))
        Next loop1

        ' Each pointer list holds at most 20001 entries, and searchtempwrite counts the used ones.
        Dim searchtemp1(3)
        Dim searchtempwrite1(20000)
        Dim searchtempwrite2(20000)
        Dim searchtempwrite = 0

        ' Type 4 skips the scan, so searchtempwrite stays 0.
        If exportdllout = 0 Then
            ' The scan starts at the second dword because each candidate is judged together with
            ' the dword before it.
            For loop1 = 1 To (metalength / 4 - 1) 'Search first 4 bytes
                Dim searchtemp = ""

                ' A candidate's top byte must be 80 or 81 hex. The dword before it must have a
                ' zero top byte and a nonzero value in one of its two lowest bytes. For example,
                ' 05 00 00 00 followed by 10 20 00 80 is taken, while 00 00 00 00 before it is
                ' not.
                If (Hex(meta(loop1 * 4 + 3)) = "80" Or Hex(meta(loop1 * 4 + 3)) = "81") AndAlso (meta(loop1 * 4 - 1) = 0 And (meta(loop1 * 4 - 3) > 0 Or meta(loop1 * 4 - 4) > 0)) Then
                    searchtemp1(0) = Hex(meta(loop1 * 4 + 3))
                    searchtemp1(1) = Hex(meta(loop1 * 4 + 2))
                    searchtemp1(2) = Hex(meta(loop1 * 4 + 1))
                    searchtemp1(3) = Hex(meta(loop1 * 4 + 0))

                    ' Hex drops leading zeros, so each byte is padded to two digits before the
                    ' four are joined in big-endian order.
                    For loop2 = 0 To 3
                        If Len(searchtemp1(loop2)) < 2 Then
                            searchtemp1(loop2) = "0" + searchtemp1(loop2)
                        End If
                    Next loop2
                    searchtemp = searchtemp1(0) + searchtemp1(1) + searchtemp1(2) + searchtemp1(3)

                    ' Example: bytes 10 20 00 80 give "80002010", and mapmagic and
                    ' metaoffset are taken off that. Only positive results are kept: list 1
                    ' holds the pointer's byte position in meta, list 2 the target.
                    tempwrite = Convert.ToInt64(searchtemp, 16) - metaoffset - mapmagic

                    If tempwrite > 0 Then
                        searchtempwrite1(searchtempwrite) = loop1 * 4
                        searchtempwrite2(searchtempwrite) = tempwrite

                        searchtempwrite += 1
                    End If
                End If

            Next loop1
        End If

        ' This type follows a chain: a table reached through the pointer list, that table's
        ' 104-byte entries, and then a table of 12-byte records reached from the last entry.
        If singleoffsetout = 1 Then
            Dim metasize1 = metasize.Text
            Dim temptable(3)
            Dim tagoffsettemp As Object = 0
            Dim tempmulti As Object = 0
            Dim warnvar As Object = 0
            Dim vector7 = metalength / 4
            Dim temptablecount As Object = 0
            Dim metaoffsettemp1 As Object = 0
            Dim tagoffsettemp16 As Object = 0
            Dim varoffset2
            ReDim varoffset2(5000)
            Dim outputline1
            ReDim outputline1(5000)
            Dim vectortemp1 As Object = 0
            Dim tempoffset1 As Object = 0
            Dim tagcount2 As Object = 0
            Dim vector12 As Object = 1
            Dim vectoroff As Object = 0
            Dim count2 As Object = 0
            warnvar = 0
            Dim vector1temp
            Dim tagcounter, tagcounter2, tempcount1, tempcount1a

            ' The first pointer whose position in meta lies past the first pointer's target
            ' decides which targets are used. Normally these are the third and fourth; when that
            ' pointer is the sixth one found, they are the fourth and fifth. If no pointer
            ' qualifies, metaoffsettemp1 stays 0.
            For loop1 = 0 To searchtempwrite - 1
                If searchtempwrite1(loop1) > searchtempwrite2(0) Then

                    If loop1 = 5 Then
                        metaoffsettemp1 = searchtempwrite2(3)
                        vector1temp = searchtempwrite2(4)
                    Else
                        metaoffsettemp1 = searchtempwrite2(2)
                        vector1temp = searchtempwrite2(3)
                    End If
                    Exit For
                End If
            Next loop1
            ' Little-endian dword at 40..43 of the block, made relative to meta by taking off
            ' mapmagic and metaoffset.
            temptable(0) = Hex(meta(metaoffsettemp1 + 43))
            temptable(1) = Hex(meta(metaoffsettemp1 + 42))
            temptable(2) = Hex(meta(metaoffsettemp1 + 41))
            temptable(3) = Hex(meta(metaoffsettemp1 + 40))

            For loop1 = 0 To 3
                If Len(temptable(loop1)) < 2 Then
                    temptable(loop1) = "0" + temptable(loop1)
                End If
            Next loop1
            Dim temptable1 = temptable(0) + temptable(1) + temptable(2) + temptable(3)
            tagoffsettemp = Convert.ToInt64(temptable1, 16)
            ' Example: a dword of 0x80001000 with mapmagic 0x80000000 and metaoffset 0x800 gives
            ' 0x800, which is the table's start in meta.
            Dim tagoffsettemp1 = tagoffsettemp - mapmagic - metaoffset
            metaoffsettemp1 = tagoffsettemp1
            Dim tagoffsettemp3 = 0
            ' The span from the table start to the other chosen target is divided by the 104-byte
            ' entry size, so a span of 312 gives 3 entries.
            Dim tagcount1 = vector1temp - metaoffsettemp1
            Dim tagcount = tagcount1 / 104

            'we have a count for the tags in our group, actually tags in our group * 104

            Dim firstpass As Object = 0
            Dim sorttagoffset
            ReDim sorttagoffset(5000)
            Dim tagcountlocal1 = 1
            Dim tagcounter2local As Object = 0
            Dim tagcountlocal As Object = 0
            Dim outputline(tagcount - 1)

            ' tagcountlocal and tagcounter2 advance together from 0, so both reads in a pass index
            ' the same entry. The dword at 76-79 goes to varoffset2 and the dword at 80-83 goes to
            ' outputline.
            For tagcounter2 = 0 To tagcount - 1
                temptable(0) = Hex(meta(metaoffsettemp1 + tagcountlocal * 104 + 79))
                temptable(1) = Hex(meta(metaoffsettemp1 + tagcountlocal * 104 + 78))
                temptable(2) = Hex(meta(metaoffsettemp1 + tagcountlocal * 104 + 77))
                temptable(3) = Hex(meta(metaoffsettemp1 + tagcountlocal * 104 + 76))

                'pad out the meta
                For tagcounter = 0 To 3
                    If Len(temptable(tagcounter)) < 2 Then
                        temptable(tagcounter) = "0" + temptable(tagcounter)
                    End If
                Next tagcounter

                Dim tagoffsettemp8 = temptable(0) + temptable(1) + temptable(2) + temptable(3)
                Dim tagoffsettemp7 = Convert.ToInt64(tagoffsettemp8, 16) - mapmagic

                ' These are file positions, not meta positions: only mapmagic is taken off,
                ' so they go straight to FileGet with the 1-based +1.
                varoffset2(tagcountlocal) = tagoffsettemp7

                temptable(0) = Hex(meta(metaoffsettemp1 + tagcounter2 * 104 + 83))
                temptable(1) = Hex(meta(metaoffsettemp1 + tagcounter2 * 104 + 82))
                temptable(2) = Hex(meta(metaoffsettemp1 + tagcounter2 * 104 + 81))
                temptable(3) = Hex(meta(metaoffsettemp1 + tagcounter2 * 104 + 80))

                'pad out the meta
                For tagcounter = 0 To 3
                    If Len(temptable(tagcounter)) < 2 Then
                        temptable(tagcounter) = "0" + temptable(tagcounter)
                    End If
                Next tagcounter

                Dim tagoffsettempa1 = temptable(0) + temptable(1) + temptable(2) + temptable(3)
                Dim tagoffsettempa2 = Convert.ToInt64(tagoffsettempa1, 16) - mapmagic

                outputline(tagcounter2local) = tagoffsettempa2

                tagcountlocal = tagcountlocal + 1
                tagcounter2local = tagcounter2local + 1
            Next tagcounter2

            ' Only entries whose dword at 100-103 has a top byte of 80 or 81 hex get an
            ' outputline1 value. The others stay Nothing, which the check before the reads relies
            ' on for the last entry.
            For loop1 = 0 To tagcounter2local - 1
                If Hex(meta(metaoffsettemp1 + loop1 * 104 + 103)) = "80" Or Hex(meta(metaoffsettemp1 + loop1 * 104 + 103)) = "81" Then

                    temptable(0) = Hex(meta(metaoffsettemp1 + loop1 * 104 + 103))
                    temptable(1) = Hex(meta(metaoffsettemp1 + loop1 * 104 + 102))
                    temptable(2) = Hex(meta(metaoffsettemp1 + loop1 * 104 + 101))
                    temptable(3) = Hex(meta(metaoffsettemp1 + loop1 * 104 + 100))

                    For tagcounter = 0 To 3
                        If Len(temptable(tagcounter)) < 2 Then
                            temptable(tagcounter) = "0" + temptable(tagcounter)
                        End If
                    Next tagcounter
                    Dim tagoffsettempa1 = temptable(0) + temptable(1) + temptable(2) + temptable(3)
                    Dim tagoffsettempa2 = Convert.ToInt64(tagoffsettempa1, 16) - mapmagic

                    outputline1(loop1) = tagoffsettempa2
                End If
            Next loop1

            Dim sortoffset
            ReDim sortoffset(tagcounter2local)
            Dim tempoffset6 As Object = 0
            Dim offsettemp(1)
            Dim tempoffset6B

            ' Each entry's block length is derived here. The first is the 16-bit little-endian
            ' value at 72-73 times 2 plus 10, so bytes 05 01 give 0x105 = 261 and a length of 532.
            ' Each later length is the previous entry's offset minus this entry's. tempoffset6
            ' sums them into one read size.
            For tagcounter2 = 0 To tagcounter2local - 1

                If firstpass = 0 Then
                    offsettemp(0) = Hex(meta(metaoffsettemp1 + 72))
                    offsettemp(1) = Hex(meta(metaoffsettemp1 + 73))

                    If Len(offsettemp(0)) < 2 Then
                        offsettemp(0) = "0" + offsettemp(0)
                    End If
                    ' Only the low byte needs padding, because the high byte's digits lead and a
                    ' missing leading zero there does not change the value.
                    tempoffset6B = offsettemp(1) + offsettemp(0)
                    tempoffset6B = Convert.ToInt64(tempoffset6B, 16) * 2 + 10
                    firstpass = 1

                    sorttagoffset(tagcounter2) = tempoffset6B
                    tempoffset6 = tempoffset6 + tempoffset6B
                Else

                    ' Descending offsets make each difference positive; for example, 0x5000
                    ' followed by 0x4800 gives 0x800 bytes.
                    tempoffset6B = varoffset2(tagcounter2 - 1) - varoffset2(tagcounter2)
                    sorttagoffset(tagcounter2) = tempoffset6B
                    tempoffset6 = tempoffset6 + tempoffset6B

                End If

            Next tagcounter2

            ' writedata takes the summed length, and tagblock gets one 12-byte record per entry.
            Dim writedata(tempoffset6 - 1) As Byte
            ReDim tagblock(tagcounter2local * 12 - 1)

            ' Without a pointer in the last entry there is no table to read.
            If IsNothing(outputline1(tagcounter2local - 1)) Then
                MsgBox("Invalid model data")
                Exit Function
            End If

            'File for input
            Dim tempstore = FreeFile()
            FileOpen(tempstore, filename1.Text, OpenMode.Binary)
            Dim tempfileoffset = LOF(tempstore)
            If tempfileoffset = 0 Then
                FileClose(tempstore)
                MsgBox("Empty file")
                Exit Function
            End If
            ' Both reads start at the last entry's offset, which is the lowest when the
            ' offsets descend. writedata is tempoffset6 bytes long.
            FileGet(tempstore, writedata, varoffset2(tagcounter2local - 1) + 1)
            FileGet(tempstore, tagblock, outputline1(tagcounter2local - 1) + 1)
            FileClose(tempstore)

            'indexing code

            Dim temptaginstance(tagcounter2local)

            ' Each 12-byte record holds a little-endian pointer at bytes 4-7. Only mapmagic is
            ' taken off, which gives a file position.
            For tempcount1a = 0 To (tagcounter2local - 1)
                temptable(0) = Hex(tagblock(tempcount1a * 12 + 7))
                temptable(1) = Hex(tagblock(tempcount1a * 12 + 6))
                temptable(2) = Hex(tagblock(tempcount1a * 12 + 5))
                temptable(3) = Hex(tagblock(tempcount1a * 12 + 4))

                'pad out the meta
                For tagcounter = 0 To 3
                    If Len(temptable(tagcounter)) < 2 Then
                        temptable(tagcounter) = "0" + temptable(tagcounter)
                    End If
                Next tagcounter
                Dim tagoffsettempb1 = temptable(0) + temptable(1) + temptable(2) + temptable(3)
                Dim tagoffsettempb2 = Convert.ToInt64(tagoffsettempb1, 16) - mapmagic

                temptaginstance(tempcount1a) = tagoffsettempb2
            Next tempcount1a

            firstpass = 0
            Dim tempoffset7 As Object = 0

            ' Here the positions ascend, so each record's length is the next position minus its
            ' own. The last record's length is the 16-bit value at 88-89 of the first table entry
            ' times 32, so bytes 02 00 give 64. tempoffset7 totals the lengths so that one read
            ' from the first position covers every block.
            For tempcount1 = 0 To tagcounter2local - 1

                If firstpass = 0 Then
                    offsettemp(0) = Hex(meta(metaoffsettemp1 + 88))
                    offsettemp(1) = Hex(meta(metaoffsettemp1 + 89))

                    If Len(offsettemp(0)) < 2 Then
                        offsettemp(0) = "0" + offsettemp(0)
                    End If
                    tempoffset6B = offsettemp(1) + offsettemp(0)
                    tempoffset6B = Convert.ToInt64(tempoffset6B, 16) * 32
                    firstpass = 1

                    sortoffset(tagcounter2local - 1) = tempoffset6B
                    tempoffset7 = tempoffset7 + tempoffset6B
                Else
                    tempoffset6B = temptaginstance(tempcount1) - temptaginstance(tempcount1 - 1)

                    sortoffset(tempcount1 - 1) = tempoffset6B
                    tempoffset7 = tempoffset7 + tempoffset6B
                End If

            Next tempcount1

            ' tagfinal spans from the first record's position to the end of the last record's
            ' block.
            Dim tagfinal(tempoffset7 - 1) As Byte

            Dim tempstore2 = FreeFile()
            FileOpen(tempstore2, filename1.Text, OpenMode.Binary)
            Dim tempfileoffset2 = LOF(tempstore2)
            If tempfileoffset2 = 0 Then
                FileClose(tempstore2)
                MsgBox("Empty file")
                Exit Function
            End If
            FileGet(tempstore2, tagfinal, temptaginstance(0) + 1)
            FileClose(tempstore2)

            'write bits here
            Dim bincount = FreeFile()
            FileOpen(bincount, exportname + ".idat", OpenMode.Binary, OpenAccess.Write)
            FilePut(bincount, writedata, 1)
            FileClose(bincount)

            bincount = FreeFile()
            FileOpen(bincount, exportname + ".vdat", OpenMode.Binary, OpenAccess.Write)
            FilePut(bincount, tagfinal, 1)
            FileClose(bincount)

            bincount = FreeFile()
            FileOpen(bincount, exportname + ".inti", OpenMode.Binary, OpenAccess.Write)
            FilePut(bincount, outidat, 1)
            FileClose(bincount)

            bincount = FreeFile()
            FileOpen(bincount, exportname + ".intv", OpenMode.Binary, OpenAccess.Write)
            FilePut(bincount, tagblock, 1)
            FileClose(bincount)
        End If

        ' Type 5 takes all three files from mod2's arrays, including .data from mod2.fixedmeta, so
        ' the bytes read from the map are not written for this type.
        If bitmapout = 1 Then
            Dim bitmapdata As Integer

            bitmapdata = FreeFile()
            FileOpen(bitmapdata, exportname + ".data", OpenMode.Binary, OpenAccess.Write)
            FilePut(bitmapdata, mod2.fixedmeta, 1)
            FileClose(bitmapdata)

            bitmapdata = FreeFile()
            FileOpen(bitmapdata, exportname + ".idat", OpenMode.Binary, OpenAccess.Write)
            FilePut(bitmapdata, mod2.rawdatai, 1)
            FileClose(bitmapdata)

            bitmapdata = FreeFile()
            FileOpen(bitmapdata, exportname + ".vdat", OpenMode.Binary, OpenAccess.Write)
            FilePut(bitmapdata, mod2.rawdatav, 1)
            FileClose(bitmapdata)
        End If

        Dim rawdata As Integer

        ' Every type except 5 writes the bytes read from the map as .data.
        If bitmapout = 0 Then
            rawdata = FreeFile()
            FileOpen(rawdata, exportname + ".data", OpenMode.Binary, OpenAccess.Write)
            FilePut(rawdata, meta, 1)
            FileClose(rawdata)
        End If

        ' The header is written for every type, with a fixed 28-byte part followed by the name.
        rawdata = FreeFile()
        FileOpen(rawdata, exportname + ".datx", OpenMode.Binary, OpenAccess.Write)
        FilePut(rawdata, magic, 1)
        FileClose(rawdata)

        ' Types 1 and 2 both write .rdat, one from snd.rawdata and the other from bitmap.rawdata.
        ' Neither array is filled in this method.
        If rawout = 1 Then
            rawdata = FreeFile()
            FileOpen(rawdata, exportname + ".rdat", OpenMode.Binary, OpenAccess.Write)
            FilePut(rawdata, snd.rawdata, 1)
            FileClose(rawdata)
        End If

        If logicout = 1 Then
            rawdata = FreeFile()
            FileOpen(rawdata, exportname + ".rdat", OpenMode.Binary, OpenAccess.Write)
            FilePut(rawdata, bitmap.rawdata, 1)
            FileClose(rawdata)
        End If

    End Function

End Class
