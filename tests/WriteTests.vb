Imports System.IO
Imports WindowsApplication2

''' <summary>
''' Checks the files Save Meta writes next to the map, and what Swap, Mass Swap and Save Changes
''' write into the map. Each export goes through the save dialog into the temporary map's folder.
''' Its files are read back and compared with MapBytes or with fill bytes of known sizes. Edits are
''' checked by picking another tag and back, so the form reads them from the file.
''' </summary>
Public Class WriteTests
    <Fact>
    Sub SaveMetaExportsAWeaponWithItsReferences()
        Using f = Open("xbox.map")
            Pick(f, "weap", "weapons\pistol\pistol")
            Dim export = SaveMeta(f)
            ' The .data file is the meta exactly as stored in the map, byte for byte.
            Assert.Equal(MapBytes(f), File.ReadAllBytes(export & ".data"))
            ' Each .txt line gives the kind, the hex offset within the meta, the class and the
            ' name. Only the first six lines are checked.
            Assert.Equal({"Dependency - 0x16 - mode - weapons\pistol\pistol", "Dependency - 0x48 - bitm - weapons\pistol\bitmaps\pistol",
                          "Dependency - 0x64 - snd! - sound\weapons\pistol\fire", "Dependency - 0x80 - bitm - weapons\pistol\bitmaps\pistol",
                          "Dependency - 0x96 - effe - Nulled Out", "Lone ID - 0x132 - weap - weapons\rifle\rifle"},
                         File.ReadAllLines(export & ".txt").Take(6))
            Dim datx = File.ReadAllBytes(export & ".datx")
            ' Bytes 6 and 7 hold the tag's offset high byte first, so an offset of 0x1234 would
            ' give 0x12, 0x34. Bytes 8 to 11 are the pistol's ident E1760002 in the same order.
            Assert.Equal({&H80, 0, 0, 0, 0, 0, Convert.ToInt32(f.offset.Text, 16) >> 8, Convert.ToInt32(f.offset.Text, 16) And &HFF, &HE1, &H76, 0, 2}, datx.Take(12).Select(Function(b) CInt(b)))
            Assert.Equal("weapons\pistol\pistol", Text.Encoding.ASCII.GetString(datx, 28, datx.Length - 28))
        End Using
    End Sub

    <Theory>
    <InlineData("snd!", "sound\weapons\pistol\fire", &H64, &H180, &H65, &H1C0)>
    <InlineData("bitm", "weapons\pistol\bitmaps\pistol", &H3C, &H100, &H3D, &H200)>
    Sub SaveMetaExportsRawData(cls As String, name As String, fill As Byte, size As Integer, fill2 As Byte, size2 As Integer)
        Using f = Open("xbox.map")
            Pick(f, cls, name)
            Dim raw = File.ReadAllBytes(SaveMeta(f) & ".rdat")
            ' Worked example: the sound is 0x180 bytes of 0x64 then 0x1C0 bytes of 0x65, 0x340 or
            ' 832 bytes in all. The bitmap's two blocks cover only 0x300 of its 1536 bytes, so
            ' just that prefix is compared.
            Assert.Equal(Enumerable.Repeat(fill, size).Concat(Enumerable.Repeat(fill2, size2)), raw.Take(size + size2))
            Assert.Equal(CInt(f.rawdata.Text), raw.Length)
        End Using
    End Sub

    <Fact>
    Sub SaveMetaExportsOnlyTheSoundsOwnRawData()
        Using f = Open("xbox.map")
            Pick(f, "snd!", "sound\weapons\pistol\fire")
            ' These four bytes match the rifle fire sound's ident used in InjectTests. Afterwards
            ' only the 0x1C0 block of 0x65 is exported.
            Poke(f, &HEC + 52, &HE1, &H7A, 0, 6)
            Pick(f, "snd!", "sound\weapons\rifle\fire")
            Pick(f, "snd!", "sound\weapons\pistol\fire")
            Assert.Equal(Enumerable.Repeat(CByte(&H65), &H1C0), File.ReadAllBytes(SaveMeta(f) & ".rdat"))
            ' with no record of its own it has no raw data
            Poke(f, &HEC + 124 + 52, &HE1, &H7A, 0, 6)
            Pick(f, "snd!", "sound\weapons\rifle\fire")
            Pick(f, "snd!", "sound\weapons\pistol\fire")
            Assert.Equal(0, CInt(f.rawdata.Text))
            Assert.Empty(File.ReadAllBytes(SaveMeta(f, "none") & ".rdat"))
        End Using
    End Sub

    <Fact>
    Sub SaveMetaOfLinkedItemsSavesEachOnceInTheChosenFolder()
        Using f = Open("xbox.map")
            Pick(f, "weap", "weapons\pistol\pistol")
            f.recursive.Checked = True
            Dim folder = Path.GetDirectoryName(SaveMeta(f))
            ' The bitmap referenced twice gets one file, so there are four .data files in all.
            ' Ordinal ordering keeps the comparison stable.
            Assert.Equal({"(bitm) - weapons.pistol.bitmaps.pistol.data", "(mode) - weapons.pistol.pistol.data", "(snd!) - sound.weapons.pistol.fire.data", "export.data.data"},
                         Directory.GetFiles(folder, "*.data").Select(Function(p) Path.GetFileName(p)).OrderBy(Function(n) n, StringComparer.Ordinal))
        End Using
    End Sub

    <Fact>
    Sub SaveMetaExportsAModelsIndexAndVertexData()
        Using f = Open("xbox.map")
            Pick(f, "mode", "weapons\pistol\pistol")
            Dim export = SaveMeta(f)
            Assert.Equal(MapBytes(f), File.ReadAllBytes(export & ".data"))
            ' The sizes 92 and 224 match the raw sizes the form shows for this model.
            Assert.Equal(Enumerable.Repeat(CByte(&HA7), 92), File.ReadAllBytes(export & ".idat").Take(92))
            Assert.Equal(Enumerable.Repeat(CByte(&HC7), 224), File.ReadAllBytes(export & ".vdat"))
            Assert.Equal(24, File.ReadAllBytes(export & ".intv").Length)
        End Using
    End Sub

    <Fact>
    Sub SaveMetaExportsACEModelsVertexData()
        Using f = Open("ce.map")
            Pick(f, "mod2", "weapons\pistol\pistol")
            ' 176 plus 132 is 308, the second raw size the form shows for this CE model.
            Assert.Equal(Enumerable.Repeat(CByte(&HF1), 176).Concat(Enumerable.Repeat(CByte(&HF0), 132)), File.ReadAllBytes(SaveMeta(f) & ".vdat"))
        End Using
    End Sub

    <Fact>
    Sub SaveMetaWithNothingShownAsksForATag()
        Using f = Open("xbox.map")
            Assert.Equal({"Pick something to save."}, New Answers().Run(Sub() f.Button3.PerformClick()).Said)
        End Using
    End Sub

    <Fact>
    Sub SwapWritesTheChosenTagIntoTheReference()
        Using f = Open("xbox.map")
            Pick(f, "weap", "weapons\pistol\pistol")
            f.ListBox1.SelectedIndex = 1
            f.tagtypex2.SelectedItem = "weapons\rifle\bitmaps\rifle"
            ' Button4 swaps the selected reference to the chosen name and updates its list row at
            ' once.
            f.Button4.PerformClick()
            Assert.Equal(" 1. Dependency - bitm - weapons\rifle\bitmaps\rifle", f.ListBox1.Items(1))
            ' the first tag of the map, and a new type with no name picked yet
            f.ListBox1.SelectedIndex = 0
            f.tagtypex.SelectedItem = "scnr"
            f.tagtypex2.SelectedItem = "levels\test\testmap"
            f.Button4.PerformClick()
            ' The reference at 0x1C now holds E1740000, the ident written for levels\test\testmap.
            Assert.Equal("E1740000", BitConverter.ToString(MapBytes(f), &H1C, 4).Replace("-", ""))
            f.ListBox1.SelectedIndex = 2
            f.tagtypex.SelectedItem = "bitm"
            f.Button4.PerformClick()
            ' With a new type chosen but no name, the swap leaves the reference as it was.
            Assert.Equal(" 2. Dependency - snd! - sound\weapons\pistol\fire", f.ListBox1.Items(2))
            Pick(f, "weap", "weapons\rifle\rifle")
            Pick(f, "weap", "weapons\pistol\pistol")
            ' Rereading from the file shows rows 0 and 1 changed, while row 3, the other bitmap
            ' reference, is untouched.
            Assert.Equal({" 0. Dependency - scnr - levels\test\testmap", " 1. Dependency - bitm - weapons\rifle\bitmaps\rifle", " 3. Dependency - bitm - weapons\pistol\bitmaps\pistol"}, {Listed(f)(0), Listed(f)(1), Listed(f)(3)})
        End Using
    End Sub

    <Fact>
    Sub MassSwapSwapsEveryEqualReference()
        Using f = Open("xbox.map")
            Pick(f, "weap", "weapons\pistol\pistol")
            f.ListBox1.SelectedIndex = 3
            f.tagtypex2.SelectedItem = "weapons\rifle\bitmaps\rifle"
            f.Button6.PerformClick()
            Assert.Equal("Dependency - bitm - weapons\pistol\bitmaps\pistol", f3.ListBox1.SelectedItem)
            f3.Button1.PerformClick()
            Pick(f, "weap", "weapons\rifle\rifle")
            Pick(f, "weap", "weapons\pistol\pistol")
            ' Both references that named the pistol bitmap now name the rifle's, while the sound
            ' at row 2 keeps its target.
            Assert.Equal({" 1. Dependency - bitm - weapons\rifle\bitmaps\rifle", " 3. Dependency - bitm - weapons\rifle\bitmaps\rifle"}, {Listed(f)(1), Listed(f)(3)})
            Assert.Equal(" 2. Dependency - snd! - sound\weapons\pistol\fire", Listed(f)(2))
        End Using
    End Sub

    <Fact>
    Sub SaveChangesRenamesTheTag()
        Using f = Open("xbox.map")
            Pick(f, "weap", "weapons\pistol\pistol")
            f.namebox.Text = "weapons\pistol\gun"
            ' Save Changes renames the tree node, and the renamed tag keeps its three class names.
            f.Button5.PerformClick()
            Assert.Equal({"weapons\pistol\gun", "weapons\rifle\rifle"}, TypeNode(f, "weap").Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
            Pick(f, "weap", "weapons\pistol\gun")
            Assert.Equal({"weap", "item", "obje"}, {f.tagtype1.Text, f.tagtype2.Text, f.tagtype3.Text})
        End Using
    End Sub
End Class
