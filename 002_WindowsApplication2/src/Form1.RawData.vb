' Finds the pointer-like entries in a tag's meta bytes and uses them to load the tag's raw sound
' or bitmap data from the map file. checkreflexives must run first, because it fills reflex,
' reflex2 and reflexcount. sounddata and bitmapdata then pick a target from those arrays and walk
' fixed-size records that match identbytes. Each reads the bytes from the first raw offset to the
' end of the last into snd or bitmap, and shows the size in rawdata.
Imports System.IO
Imports System.IO.Directory
Partial Public Class Form1
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Number of valid entries in reflex and reflex2; checkreflexives resets it on each call.
    ''' </summary>
    Dim reflexcount As Object
    ''' <summary>
    ''' Byte positions of pointer words within metaload. Entries are written without ReDim here, so
    ''' the array must already be large enough.
    ''' </summary>
    Dim reflex() As Object
    Dim reflex2() As Object
    Dim metaload() As Byte
    ''' <summary>
    ''' mapmagic is subtracted from raw pointer values to turn them into meta-relative offsets.
    ''' </summary>
    Dim mapmagic, mhandle2, mhandlesize2, tagoffset As Object
#Region " Windows Form Designer generated code "
    Friend WithEvents filename1 As System.Windows.Forms.TextBox
#End Region

    ''' <summary>
    ''' Starts at x = 1 so the word before it always exists. A word counts as a pointer when its top
    ''' byte is 40, 41, 80 or 81 and the previous word has a zero top byte and nonzero low 16 bits.
    ''' </summary>
    Function checkreflexives(ByVal offset2, ByVal sizex)
        reflexcount = 0
        Dim x, sub1(3), y, z, refoff
        For x = 1 To (sizex / 4) - 1
            If ((x * 4) + 3) >= metaload.Length Then Exit For
            If Hex(metaload(((x * 4) + 3))) = "40" Or Hex(metaload(((x * 4) + 3))) = "41" Or Hex(metaload(((x * 4) + 3))) = "80" Or Hex(metaload(((x * 4) + 3))) = "81" Then
                If metaload(((x * 4) - 1)) = 0 And (metaload(((x * 4) - 3)) > 0 Or metaload(((x * 4) - 4)) > 0) Then
                    sub1(0) = Hex(metaload(((x * 4) + 3)))
                    sub1(1) = Hex(metaload(((x * 4) + 2)))
                    sub1(2) = Hex(metaload(((x * 4) + 1)))
                    sub1(3) = Hex(metaload(((x * 4) + 0)))
                    For y = 0 To 3
                        If Len(sub1(y)) < 2 Then sub1(y) = "0" & sub1(y)
                    Next y
                    ' The bytes are reversed into hex, so bytes 10 20 00 40 give "40002010", the
                    ' little-endian value 0x40002010.
                    z = sub1(0) + sub1(1) + sub1(2) + sub1(3)
                    refoff = Convert.ToInt64(z, 16) - offset2 - mapmagic
                    ' Only targets strictly between map.tagoffset and map.mapsize are kept.
                    ' offset2 is added back because refoff is relative to it.
                    If (((refoff + offset2) > map.tagoffset) And ((refoff + offset2) < map.mapsize)) Then
                        reflex(reflexcount) = x * 4
                        reflex2(reflexcount) = refoff
                        reflexcount = reflexcount + 1
                    End If
                End If
            End If
        Next x
    End Function
    Function sounddata(ByVal size) As Object
        Dim snddata() As Byte = New Byte(0) {}
        Dim snddataoff, x, sub1(), data2, data3, data, off, syncid, y, z As Object
        Dim uptwo As Object
        Dim sub3(0) As Object
        syncid = 0
        data2 = 0
        snddataoff = 0
        off = 0
        For x = 0 To reflexcount - 1
            ' Picks the first reflexive whose position lies past the first reflexive's target. If
            ' none does, snddataoff stays 0.
            If reflex(x) > reflex2(0) And snddataoff = 0 Then
                snddataoff = reflex2(x)
                Exit For
            End If
        Next x
        snd.startofsound = snddataoff
        data2 = size - snddataoff
        ' Sound records are 124 bytes; for example, size 1000 with snddataoff 256 gives 744 / 124
        ' = 6 records.
        data3 = data2 / 124 'count
        ReDim sub1(2)
        ReDim snd.rawoff(data3 - 1)
        ReDim snd.rawoffloc(data3 - 1)
        For y = 0 To data3 - 1
            ' Only records whose bytes 52 to 55 match identbytes are used.
            If metaload(((y * 124) + snddataoff + 52)) = identbytes(0) And metaload(((y * 124) + snddataoff + 52) + 1) = identbytes(1) And metaload(((y * 124) + snddataoff + 52) + 2) = identbytes(2) And metaload(((y * 124) + snddataoff + 52) + 3) = identbytes(3) Then
                Dim sub2(3) As Object
                sub2(0) = Hex(metaload((((y * 124) + snddataoff + 72))))
                sub2(1) = Hex(metaload((((y * 124) + snddataoff + 73))))
                sub2(2) = Hex(metaload((((y * 124) + snddataoff + 74))))
                sub2(3) = Hex(metaload((((y * 124) + snddataoff + 75))))
                For z = 0 To 3
                    If Len(sub2(z)) < 2 Then sub2(z) = "0" & sub2(z)
                Next
                ' Bytes 72-75 are reassembled little-endian into the record's raw offset in the
                ' file.
                Dim suball As Object = sub2(3) + sub2(2) + sub2(1) + sub2(0)
                snd.rawoff(off) = Convert.ToInt64(suball, 16)
                snd.rawoffloc(off) = (y * 124) + snddataoff + 72
                off = off + 1
                sub1(0) = Hex(metaload(((y * 124) + snddataoff + 64)))
                sub1(1) = Hex(metaload(((y * 124) + snddataoff + 65)))
                If Len(sub1(0)) < 2 Then sub1(0) = "0" & sub1(0)
                data = sub1(1) + sub1(0)
                ' uptwo ends up holding only the 16-bit size from the last matching record.
                uptwo = Convert.ToInt64(data, 16)
            End If
        Next y
        ' off becomes the index of the last stored offset, or -1 when nothing matched.
        off = off - 1
        snd.rawoffcount = off
        ' A sound with no record of its own has no raw data.
        If off < 0 Then
            snd.rawsize = 0
            ReDim snd.rawdata(-1)
            rawdata.Text = 0
            Exit Function
        End If
        ' Offsets 1000 and 3000 with a last size of 500 give 3000 - 1000 + 500 = 2500 bytes.
        snd.rawsize = snd.rawoff(off) - snd.rawoff(0) + uptwo
        ReDim snd.rawdata(snd.rawsize - 1)
        mhandle2 = FreeFile()
        FileOpen(mhandle2, filename1.Text, OpenMode.Binary)
        mhandlesize2 = LOF(mhandle2)
        If mhandlesize2 = 0 Then
            FileClose(mhandle2)
            MsgBox("Empty file")
            Exit Function
        End If
        ' FileGet positions are 1-based, hence the +1; the read fills the whole rawdata array.
        FileGet(mhandle2, snd.rawdata, snd.rawoff(0) + 1)
        FileClose(mhandle2)
        rawdata.Text = snd.rawsize
    End Function '124 size
    ''' <summary>
    ''' Fills bitmap the way sounddata fills snd, from the 48-byte records that run from the
    ''' target of the second reflexive to the meta's end. A record is the tag's own when bytes
    ''' 32-35 equal identbytes; bytes 24-27 hold its raw offset and 28-31 its size.
    ''' </summary>
    Function bitmapdata(ByVal size) As Object
        Dim bitmdataoff, y, off, data3, lastsz As Object
        bitmdataoff = reflex2(1)
        ' Integer division drops any partial trailing record.
        data3 = (size - bitmdataoff) \ 48 'count
        ReDim bitmap.rawoff(data3 - 1)
        ReDim bitmap.rawoffloc(data3 - 1)
        off = 0
        For y = 0 To data3 - 1
            Dim rec = (y * 48) + bitmdataoff
            If metaload(rec + 32) = identbytes(0) And metaload(rec + 33) = identbytes(1) And metaload(rec + 34) = identbytes(2) And metaload(rec + 35) = identbytes(3) Then
                bitmap.rawoff(off) = BitConverter.ToInt32(metaload, rec + 24)
                bitmap.rawoffloc(off) = rec + 24
                lastsz = BitConverter.ToInt32(metaload, rec + 28)
                off = off + 1
            End If
        Next y
        off = off - 1
        bitmap.rawoffcount = off
        If off < 0 Then
            bitmap.rawsize = 0
            ReDim bitmap.rawdata(-1)
            rawdata.Text = 0
            Exit Function
        End If
        ' lastsz plays the role uptwo plays for sounds: the size of the last matching record.
        bitmap.rawsize = bitmap.rawoff(off) - bitmap.rawoff(0) + lastsz
        ReDim bitmap.rawdata(bitmap.rawsize - 1)
        mhandle2 = FreeFile()
        FileOpen(mhandle2, filename1.Text, OpenMode.Binary)
        ' Reads bitmap.rawsize bytes starting at zero-based file offset rawoff(0).
        FileGet(mhandle2, bitmap.rawdata, bitmap.rawoff(0) + 1)
        FileClose(mhandle2)
        rawdata.Text = bitmap.rawsize
    End Function
End Class
