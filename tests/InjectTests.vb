Imports System.IO
Imports WindowsApplication2

''' <summary>
''' Exports one tag with SaveMeta, picks another tag and injects the export over it. Each test then
''' checks the slot with MapBytes, or reopens the map and exports the target again. InjectMeta
''' queues the export's .data path for the file dialog ahead of the test's own answers. The returned
''' texts therefore also show which questions were asked and in what order.
''' </summary>
Public Class InjectTests
    <Fact>
    Sub InjectMetaOnlyRebasesPointersAndZeroesTheRestOfTheSlot()
        Using f = Open("xbox.map")
            Pick(f, "mode", "weapons\pistol\pistol")
            Dim export = SaveMeta(f)
            Pick(f, "mode", "weapons\rifle\rifle")
            ' No answers the raw data question, so only the meta is written.
            Assert.Equal({"Do you want to inject the model raw data?", "Done"}, InjectMeta(f, export, DialogResult.No))
            Dim slot = MapBytes(f), size = CInt(FileLen(export & ".data"))
            ' The pointer at 0x24 comes out as 0x80000080 plus the target's offset, so it follows
            ' the slot the meta now sits in rather than the pistol's old one.
            Assert.Equal(&H80000080L + Convert.ToInt64(f.offset.Text, 16), BitConverter.ToUInt32(slot, &H24))
            Assert.All(slot.Skip(size), Sub(b) Assert.Equal(0, b))
            ' The name is cut to the target's length: weapons\rifle\rifle has 19 characters, so
            ' weapons\pistol\pistol shows only its first 19.
            Assert.Equal("weapons\pistol\pist", f.namebox.Text)
        End Using
    End Sub

    ' The second case replays a remembered Nulled Out after a real tag was chosen.
    <Theory>
    <InlineData("weapons\rifle\bitmaps\rifle", Nothing, "E1780004", "E1790005")>
    <InlineData("Nulled Out", "sound\weapons\rifle\fire", "FFFFFFFF", "E17A0006")>
    Sub InjectMetaAsksForMissingTagsWhenFixMissingIsChecked(bitmap As String, sound As String, bitmapIdent As String, soundIdent As String)
        Using f = Open("xbox.map")
            Pick(f, "weap", "weapons\pistol\pistol")
            Dim export = SaveMeta(f)
            ' Renaming both bitmap references and the sound in the .txt makes them name tags the
            ' map lacks, so the inject must ask about each one.
            File.WriteAllText(export & ".txt", File.ReadAllText(export & ".txt").Replace("bitmaps\pistol", "bitmaps\missing").Replace("pistol\fire", "pistol\missing"))
            Pick(f, "weap", "weapons\rifle\rifle")
            Dim asked As New List(Of String)
            ' The Answers timer offers this function each visible window. It returns False and
            ' stays queued for any other window. On the window it waits for, it records the name
            ' shown, picks the answer, sets the check box and presses the button.
            Dim answer = Function(name As String, fix As Boolean) New Func(Of Form, Boolean)(
                Function(w)
                    If w IsNot f5 Then Return False
                    asked.Add(f5.missingname.Text)
                    f5.tagtypex2.SelectedItem = name
                    f5.CheckBox2.Checked = fix
                    f5.Button1.PerformClick()
                    Return True
                End Function)
            ' The answers follow the file path in the order the windows show: bitmap, sound, then
            ' one more. A row without a sound picks nothing and leaves that box unchecked.
            InjectMeta(f, export, answer(bitmap, True), answer(sound, sound IsNot Nothing), answer("Nulled Out", True))
            Assert.Equal({"bitm - weapons\pistol\bitmaps\missing", "snd! - sound\weapons\pistol\missing"}, asked.Take(2))
            ' Both bitmap references name the same missing tag, yet it is asked for only once, so
            ' the count is three: bitmap, sound and one more.
            Assert.Equal(3, asked.Count)
            Dim slot = MapBytes(f)
            ' both bitmap references take the one answer, the sound keeps the exported ident unless
            ' one is chosen, and the unknown lone ID is nulled out
            Assert.Equal({bitmapIdent, soundIdent, bitmapIdent, "58585858"}, {&H3C, &H4C, &H5C, &H98}.Select(Function(i) BitConverter.ToString(slot, i, 4).Replace("-", "")))
            Assert.Equal(" 1. Dependency - bitm - " & bitmap, f.ListBox1.Items(1))
        End Using
    End Sub

    <Theory>
    <InlineData("snd!", "sound\weapons\pistol\fire", "sound\weapons\rifle\fire", False)>
    <InlineData("snd!", "sound\weapons\pistol\fire", "sound\weapons\rifle\fire", True)>
    <InlineData("bitm", "weapons\pistol\bitmaps\pistol", "weapons\rifle\bitmaps\rifle", False)>
    Sub InjectMetaWritesRawDataInPlaceOrAtTheEnd(cls As String, source As String, target As String, atEnd As Boolean)
        Using f = Open("xbox.map")
            Pick(f, cls, source)
            Dim export = SaveMeta(f)
            Dim raw = File.ReadAllBytes(export & ".rdat")
            Pick(f, cls, target)
            Dim free = CInt(f.freespace.Text)
            Assert.Equal("Done", InjectMeta(f, export, DialogResult.Yes, If(atEnd, DialogResult.Yes, DialogResult.No)).Last())
            Reopen(f)
            ' Worked example: writing the 832-byte pistol sound at the end of the map's 16384 free
            ' bytes leaves 15552. Writing it in place leaves 16384.
            Assert.Equal(If(atEnd, free - raw.Length, free), CInt(f.freespace.Text))
            Pick(f, cls, target)
            ' Exporting the target again must give back exactly the source's raw data.
            Assert.Equal(raw, File.ReadAllBytes(SaveMeta(f, "again") & ".rdat"))
        End Using
    End Sub

    <Fact>
    Sub InjectMetaRefusesSoundRawDataLargerThanTheTargets()
        Using f = Open("xbox.map")
            Pick(f, "snd!", "sound\weapons\pistol\fire")
            Dim export = SaveMeta(f)
            Pick(f, "snd!", "sound\weapons\rifle\fire")
            ' the target's last permutation is 0x1A0 bytes, the export's 0x1C0
            Poke(f, &HEC + 124 + 64, &HA0, 1)
            ' Rereading both sounds makes the form pick up the poked size before the inject.
            Pick(f, "snd!", "sound\weapons\pistol\fire")
            Pick(f, "snd!", "sound\weapons\rifle\fire")
            Assert.Equal("Not enough raw data to overwrite.", InjectMeta(f, export, DialogResult.Yes, DialogResult.No).Last())
        End Using
    End Sub

    <Fact>
    Sub InjectMetaOfAModelIntoAnotherClassInjectsTheMetaOnlyOrNothing()
        Using f = Open("xbox.map")
            Pick(f, "mode", "weapons\pistol\pistol")
            Dim export = SaveMeta(f)
            Pick(f, "snd!", "sound\weapons\rifle\fire")
            Dim before = MapBytes(f)
            Dim asked = "You can only inject model raw data into another model's." & vbLf & "Do you want to inject the meta only?"
            ' No stops the inject outright, so every byte of the sound's slot stays as it was.
            Assert.Equal({asked}, InjectMeta(f, export, DialogResult.No))
            Assert.Equal(before, MapBytes(f))
            Assert.Equal({asked, "Done"}, InjectMeta(f, export, DialogResult.Yes))
            Assert.NotEqual(before, MapBytes(f))
        End Using
    End Sub

    <Theory>
    <InlineData("weapons\rifle\rifle", 0L, 92)>
    <InlineData("weapons\rifle\rifle", &H80000000L, 92)>
    <InlineData("weapons\pistol\pistol", 0L, 0)>
    Sub InjectMetaWritesAModelsRawDataIntoTheTargetModel(target As String, firstWord As Long, overwritten As Integer)
        Using f = Open("xbox.map")
            Pick(f, "mode", "weapons\pistol\pistol")
            Dim export = SaveMeta(f)
            Pick(f, "mode", target)
            ' The first four bytes of the target meta are set to the row's value before injecting,
            ' so both 0 and 0x80000000 are tried.
            Poke(f, 0, BitConverter.GetBytes(CUInt(firstWord)))
            ' the target's own index data keeps every byte that the export's does not cover
            Dim fill = Function() File.ReadAllBytes(f.filename1.Text).Count(Function(b) b = &HA8)
            ' Injecting the pistol's 92 index bytes over the rifle replaces 92 of the fill bytes.
            ' Injecting the pistol onto itself loses none.
            Dim kept = fill() - overwritten
            Assert.Equal({"Do you want to inject the model raw data?", "Done"}, InjectMeta(f, export, DialogResult.Yes))
            Assert.Equal(kept, fill())
            ' each part points at its own entry of the target's index table, 12 bytes apart
            Dim slot = MapBytes(f)
            ' CLng makes the subtraction use Long arithmetic, so the difference is signed instead
            ' of wrapping as an unsigned value.
            Assert.Equal(12L, BitConverter.ToUInt32(slot, &HD0 + 80) - CLng(BitConverter.ToUInt32(slot, &HD0 + 104 + 80)))
            Reopen(f)
            Pick(f, "mode", target)
            Assert.Equal({92, 224}, {CInt(f.rawdata.Text), CInt(f.rawdata2.Text)})
            Dim again = SaveMeta(f, "again")
            Assert.Equal(File.ReadAllBytes(export & ".vdat"), File.ReadAllBytes(again & ".vdat"))
            Assert.Equal(File.ReadAllBytes(export & ".idat").Take(92), File.ReadAllBytes(again & ".idat").Take(92))
        End Using
    End Sub

    <Fact>
    Sub InjectMetaWritesALargerBspAndMovesTheRawDataBehindIt()
        Using f = Open("xbox.map")
            Pick(f, "bitm", "weapons\pistol\bitmaps\pistol")
            Dim bitmap = File.ReadAllBytes(SaveMeta(f, "bitmap") & ".rdat")
            Pick(f, "snd!", "sound\weapons\rifle\fire")
            Dim sound = File.ReadAllBytes(SaveMeta(f, "sound") & ".rdat")
            Pick(f, "sbsp", "levels\test\testmap_bsp")
            Dim export = SaveMeta(f)
            ' New Byte(&HFF) gives 256 bytes because the bound is the last index, so the exported
            ' meta grows by 0x100.
            Using grown = File.Open(export & ".data", FileMode.Append)
                grown.Write(New Byte(&HFF) {}, 0, &H100)
            End Using
            Dim length = FileLen(f.filename1.Text)
            Assert.Equal({"Are you sure you want to inject this BSP?", "Done"}, InjectMeta(f, export, DialogResult.Yes))
            Assert.Equal(length + &H100, FileLen(f.filename1.Text))
            Reopen(f)
            Pick(f, "sbsp", "levels\test\testmap_bsp")
            Assert.Equal(&H500, CInt(f.metasize.Text))
            Pick(f, "bitm", "weapons\pistol\bitmaps\pistol")
            ' The bitmap and sound raw data saved before the inject must read back unchanged after
            ' being moved behind the larger BSP.
            Assert.Equal(bitmap, File.ReadAllBytes(SaveMeta(f, "bitmap2") & ".rdat"))
            Pick(f, "snd!", "sound\weapons\rifle\fire")
            Assert.Equal(sound, File.ReadAllBytes(SaveMeta(f, "sound2") & ".rdat"))
        End Using
    End Sub

    <Fact>
    Sub InjectMetaRefusesATagTooSmallForTheExport()
        Using f = Open("xbox.map")
            Pick(f, "mode", "weapons\rifle\rifle")
            Dim export = SaveMeta(f)
            Pick(f, "mode", "weapons\pistol\pistol")
            Dim before = MapBytes(f)
            ' With no answers beyond the file path, the single message is the refusal, and the
            ' pistol's slot is left untouched.
            Assert.StartsWith("The meta you are trying to inject over is too small", InjectMeta(f, export).Single())
            Assert.Equal(before, MapBytes(f))
        End Using
    End Sub
End Class
