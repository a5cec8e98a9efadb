' Reads a table of 104-byte model records out of the in-memory metaload buffer, then uses the
' addresses in those records to read raw model bytes from the file named in filename1. Each stored
' 32-bit address is read little-endian byte by byte, built into a hex string and rebased by
' subtracting mapmagic to give a file offset. Block sizes from the records are summed and checked
' against the file length. Two binary reads then fetch the model data and a 12-byte-per-record
' handle table, and a third read, driven by that table, fetches the polygon bytes whose totals
' appear in rawdata and rawdata2.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form



    ''' <summary>
    ''' offset2 is subtracted together with mapmagic to turn the table pointer into a metaload
    ''' index. The return value is never assigned, so the visible effects are the two text boxes and
    ''' the message boxes.
    ''' </summary>
    Function modeldata(ByVal offset2, ByVal sizex)
        Dim fil2, fil, total2, total
        Dim k2, temp1, number7, leftseek
        Dim i, j, k, l, offset, n
        Dim rawdat() As Byte
        Dim polyarray1, q
        Dim polyarray2()
        Dim handledata() As Byte
        Dim polytemp11, m, polytemp13, number3
        Dim polytemp22()
        Dim polytemp12 As Object = New Object(3) {}
        Dim lo, part, reoffset, leftcount, first, number6, filecounter, temp2, datacount, limit, k1, number9, number5
        Dim number1
        Dim number2
        Dim number0
        Dim polyarray() As Byte
        Dim polyarray4
        Dim polyarray3, polytotal, polysizes, old, x
        Dim hexsize, fileoffset, filesize, hexoffset, fileoffset2, hexoffset2, blocksize, fileoffset3, hexoffset3

        number1 = 0
        datacount = 0
        i = 0
        part = sizex / 4
        number2 = 0
        limit = 0
        offset = 0
        ' Both arrays have 5001 slots, and that count caps the number of records accepted below.
        polyarray1 = New Object(5000) {}
        polyarray4 = New Object(5000) {}
        n = 0
        number5 = 0
        number6 = 0
        first = 1
        leftseek = 0
        leftcount = 0
        i = 0

        ' Takes limit and reoffset from reflex2 for the first reflex entry above reflex2(0). Index
        ' 5 shifts the pair one slot later. If no entry qualifies, limit stays 0 and reoffset is
        ' never set.
        For k2 = 0 To reflexcount - 1
            If reflex(k2) > reflex2(0) Then
                If k2 = 5 Then ' if model.adx
                    limit = reflex2(3)
                    reoffset = reflex2(4)
                    Exit For
                Else  ' other upgrades
                    limit = reflex2(2)
                    reoffset = reflex2(3)
                    Exit For
                End If
            End If
        Next


        ' The bytes are read highest first, so the string comes out big-endian: bytes 10 20 30 40
        ' at limit+40..43 give "40302010".
        polytemp12(0) = Hex(metaload(limit + 43))
        polytemp12(1) = Hex(metaload(limit + 42))
        polytemp12(2) = Hex(metaload(limit + 41))
        polytemp12(3) = Hex(metaload(limit + 40))


        ' Hex drops leading zeros, so each byte is padded to two digits. Without the padding, byte
        ' 5 would give "5" and shift every digit after it.
        For k = 0 To 3
            If Len(polytemp12(k)) < 2 Then
                polytemp12(k) = "0" + polytemp12(k)
            End If
        Next

        number0 = polytemp12(0) + polytemp12(1) + polytemp12(2) + polytemp12(3)

        number1 = Convert.ToInt64(number0, 16)

        ' Subtracting mapmagic and offset2 turns the stored address into an index within
        ' metaload.
        temp2 = ((number1 - mapmagic) - offset2)

        limit = temp2

        old = 0

        ' reoffset marks the end of the record table, so the span divided by 104 is the record
        ' count. For example, a span of 520 gives 5 records.
        temp1 = (reoffset - limit) ' size allocated for model.adx data

        number7 = (temp1) / 104 'how many polygons are there?

        ' At least one full record is required, and no more than the slots in polyarray1.
        If number7 < 1 Or number7 > polyarray1.Length Then
            MsgBox("Invalid model data")
            Exit Function
        End If



        polytemp13 = 0

        polytemp11 = New Object(5000) {}

        number9 = 1
        l = 0
        filecounter = 0
        'load header polygon data

        ReDim polyarray2(number7 - 1)

        ' Each record yields a data pointer from +76..79 and a second value from +80..83, both
        ' rebased by mapmagic.
        For m = 0 To number7 - 1
            polytemp12(0) = Hex(metaload(limit + (filecounter * 104) + 79))
            polytemp12(1) = Hex(metaload(limit + (filecounter * 104) + 78))
            polytemp12(2) = Hex(metaload(limit + (filecounter * 104) + 77))
            polytemp12(3) = Hex(metaload(limit + (filecounter * 104) + 76))


            For j = 0 To 3
                If Len(polytemp12(j)) < 2 Then
                    polytemp12(j) = "0" + polytemp12(j)
                End If
            Next

            hexoffset = polytemp12(0) + polytemp12(1) + polytemp12(2) + polytemp12(3)

            fileoffset = Convert.ToInt64(hexoffset, 16) - mapmagic

            polyarray1(filecounter) = fileoffset

            ' m and filecounter advance together, so both reads address the same record.
            polytemp12(0) = Hex(metaload(limit + (m * 104) + 83))
            polytemp12(1) = Hex(metaload(limit + (m * 104) + 82))
            polytemp12(2) = Hex(metaload(limit + (m * 104) + 81))
            polytemp12(3) = Hex(metaload(limit + (m * 104) + 80))

            For j = 0 To 3
                If Len(polytemp12(j)) < 2 Then
                    polytemp12(j) = "0" + polytemp12(j)
                End If
            Next

            hexsize = polytemp12(0) + polytemp12(1) + polytemp12(2) + polytemp12(3)

            filesize = Convert.ToInt64(hexsize, 16) - mapmagic

            polyarray2(l) = filesize 'calculated file size

            filecounter = filecounter + 1
            l = l + 1
        Next

        ' Only records whose byte +103 reads "80" or "81" get a handle pointer from +100..103. For
        ' the others, polyarray4 stays Nothing.
        For lo = 0 To l - 1
            If Hex(metaload(limit + (lo * 104) + 103)) = "80" Or Hex(metaload(limit + (lo * 104) + 103)) = "81" Then
                polytemp12(0) = Hex(metaload(limit + (lo * 104) + 103))
                polytemp12(1) = Hex(metaload(limit + (lo * 104) + 102))
                polytemp12(2) = Hex(metaload(limit + (lo * 104) + 101))
                polytemp12(3) = Hex(metaload(limit + (lo * 104) + 100))

                For j = 0 To 3
                    If Len(polytemp12(j)) < 2 Then
                        polytemp12(j) = "0" + polytemp12(j)
                    End If
                Next

                hexoffset2 = polytemp12(0) + polytemp12(1) + polytemp12(2) + polytemp12(3)

                fileoffset2 = Convert.ToInt64(hexoffset2, 16) - mapmagic

                polyarray4(lo) = fileoffset2
            End If
        Next

        polysizes = New Object(l) {}

        q = 0

        ReDim polytemp22(1)

        ' The first size is a 16-bit count at limit+72..73 times 2 plus 10: bytes 34 12 give
        ' 0x1234 = 4660, so the size is 9330. Each later size is the previous record's pointer
        ' minus the current one, so the pointers are expected to descend.
        For k1 = 0 To l - 1

            If polytemp13 = 0 Then

                ' polytemp22(1) is the high byte and leads the string, so only the low byte needs
                ' padding.
                polytemp22(0) = Hex(metaload(limit + 72))
                polytemp22(1) = Hex(metaload(limit + 73))

                If Len(polytemp22(0)) < 2 Then
                    polytemp22(0) = "0" + polytemp22(0)
                End If


                number3 = polytemp22(1) + polytemp22(0)

                number3 = Convert.ToInt64(number3, 16) * 2 + 10

                polytemp13 = 1

                polytemp11(k1) = number3

                q = q + number3

            Else
                blocksize = polyarray1(k1 - 1) - polyarray1(k1)

                polytemp11(k1) = blocksize

                q = q + blocksize
            End If

        Next

        If q < 0 Or q > FileLen(filename1.Text) Then
            MsgBox("Invalid model data")
            Exit Function
        End If

        ' rawdat holds q+1 bytes, and FileGet fills the whole array.
        ReDim rawdat(q)


        ' The handle table has twelve bytes per record.
        ReDim handledata(l * 12 - 1)


        ' Without a handle pointer in the last record there is no table to read.
        If IsNothing(polyarray4(l - 1)) Then
            MsgBox("Invalid model data")
            Exit Function
        End If

        fil = FreeFile()

        FileOpen(fil, filename1.Text, OpenMode.Binary)
        total = LOF(fil)
        If total = 0 Then
            FileClose(fil)
            MsgBox("Empty file")
        Else
            ' FileGet positions are 1-based, hence the +1. Reading starts at the last record's
            ' pointer, the lowest when pointers descend, so one read spans every block.
            FileGet(fil, rawdat, polyarray1(l - 1) + 1)
            FileGet(fil, handledata, polyarray4(l - 1) + 1)
            FileClose(fil)

            polyarray3 = New Object(l) {}

            ' Each 12-byte handle entry carries a pointer at bytes 4..7, rebased by mapmagic.
            For x = 0 To l - 1
                polytemp12(0) = Hex(handledata(x * 12 + 7))
                polytemp12(1) = Hex(handledata(x * 12 + 6))
                polytemp12(2) = Hex(handledata(x * 12 + 5))
                polytemp12(3) = Hex(handledata(x * 12 + 4))

                For j = 0 To 3
                    If Len(polytemp12(j)) < 2 Then
                        polytemp12(j) = "0" + polytemp12(j)
                    End If
                Next

                hexoffset3 = polytemp12(0) + polytemp12(1) + polytemp12(2) + polytemp12(3)

                fileoffset3 = Convert.ToInt64(hexoffset3, 16) - mapmagic

                polyarray3(x) = fileoffset3


            Next

            polytemp13 = 0

            polytotal = 0
            ' Each record's 16-bit count at +88..89 times 32 gives its polygon byte size. For
            ' example, a count of 3 gives 96.
            For k1 = 0 To l - 1
                polytemp22(0) = Hex(metaload(limit + (k1 * 104) + 88))
                polytemp22(1) = Hex(metaload(limit + (k1 * 104) + 89))


                If Len(polytemp22(0)) < 2 Then
                    polytemp22(0) = "0" + polytemp22(0)
                End If

                number3 = polytemp22(1) + polytemp22(0)

                number3 = Convert.ToInt64(number3, 16) * 32

                polytemp13 = 1

                polysizes(k1) = number3

                polytotal = polytotal + number3
            Next


            ' The polygon total must not exceed the file length found by the first open.
            If polytotal > total Then
                MsgBox("Invalid model data")
                Exit Function
            End If

            ReDim polyarray(polytotal - 1)

            fil2 = FreeFile()


            FileOpen(fil2, filename1.Text, OpenMode.Binary)

            total2 = LOF(fil2)
            If total2 = 0 Then
                FileClose(fil2)
                MsgBox("Empty file")
            Else
                ' Only the first handle entry's pointer is used, as the start of one contiguous
                ' read of polytotal bytes.
                FileGet(fil2, polyarray, polyarray3(0) + 1)
                FileClose(fil2)


                ' The summed block size q and the polygon total are shown as text.
                rawdata.Text = q

                rawdata2.Text = polytotal

            End If
        End If

    End Function


End Class
