Imports WindowsApplication2

''' <summary>
''' Drives the editor through its menus, tree and buttons on a temporary copy of a fixture map, then
''' checks what each action shows. An Answers timer answers any window that an action waits on while
''' the action runs. With no answers queued, each message box is clicked OK and its text is kept in
''' Said. Poke writes into the map file behind the form's back, so a test picks another tag and then
''' the poked one again to make the form read the new bytes.
''' </summary>
Public Class EditorTests
    <Fact>
    Sub OpenListsTheMapsTagsUnderTheirTypes()
        Using f = Open("xbox.map")
            Assert.Equal("Xinject - testmap - Xbox", f.Text)
            Assert.Equal(Color.Silver, f.BackColor)
            Assert.Equal("80000000", f.magic1.Text)
            Assert.Equal(16384, CInt(f.freespace.Text))
            Assert.Equal(79, f.TreeView1.Nodes.Count)
            ' Tag nodes sit under a type node whose text starts with the class and " - ". TypeNode
            ' finds that node by this prefix.
            Assert.Equal({"weapons\pistol\pistol", "weapons\rifle\rifle"}, TypeNode(f, "weap").Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
            Assert.Equal(2, TypeNode(f, "mode").Nodes.Count)
        End Using
    End Sub

    <Fact>
    Sub PickingATagShowsItsDetailsAndReferences()
        Using f = Open("xbox.map")
            f.MenuItem10.PerformClick()
            Pick(f, "weap", "weapons\pistol\pistol")
            Assert.Equal("weapons\pistol\pistol", f.namebox.Text)
            Assert.Equal("E1760002", f.ident.Text)
            Assert.Equal("weap", f.tagtype1.Text)
            Assert.Equal(320, CInt(f.metasize.Text))
            Assert.Equal({" 0. Dependency - mode - weapons\pistol\pistol", " 1. Dependency - bitm - weapons\pistol\bitmaps\pistol",
                          " 2. Dependency - snd! - sound\weapons\pistol\fire", " 3. Dependency - bitm - weapons\pistol\bitmaps\pistol",
                          " 4. Dependency - effe - Nulled Out", " 5. Lone ID - weap - weapons\rifle\rifle", " 6. Lone ID - Unknown Lone ID"}, Listed(f))
            ' Selecting a type node instead of a tag leaves nothing shown: the name box empties
            ' and the reference list clears.
            f.TreeView1.SelectedNode = TypeNode(f, "weap")
            Assert.Equal("", f.namebox.Text)
            Assert.Empty(Listed(f))
        End Using
    End Sub

    <Theory>
    <InlineData("xbox.map", "snd!", "sound\weapons\pistol\fire", 832, 0)>
    <InlineData("xbox.map", "bitm", "weapons\pistol\bitmaps\pistol", 1536, 0)>
    <InlineData("xbox.map", "mode", "weapons\pistol\pistol", 92, 224)>
    <InlineData("ce.map", "mod2", "weapons\pistol\pistol", 94, 308)>
    Sub PickingATagWithRawDataShowsItsSizes(map As String, cls As String, name As String, raw As Integer, raw2 As Integer)
        Using f = Open(map)
            Pick(f, cls, name)
            Assert.Equal({raw, raw2}, {CInt(f.rawdata.Text), CInt(f.rawdata2.Text)})
        End Using
    End Sub

    <Fact>
    Sub MagicCalculatorStartsWithTheMapsMagic()
        Using f = Open("xbox.map")
            f.MenuItem13.PerformClick()
            ' Last takes the newest calculator window, in case one from an earlier action is still
            ' open.
            Dim calc = Application.OpenForms.OfType(Of Form7).Last()
            Assert.Equal("80000000", calc.n2.Text)
            calc.n1.Text = "100"
            ' Worked example: 0x100 plus the magic 0x80000000 gives 80000100. The subtraction
            ' below takes 0x80000140 back to 140.
            calc.Button3.PerformClick()
            Assert.Equal("80000100", calc.result.Text)
            calc.n1.Text = "80000140"
            calc.Button1.PerformClick()
            Assert.Equal("140", calc.result.Text)
            calc.Button5.PerformClick()
            Assert.Equal("40010080", calc.n1.Text)
            calc.n1.Text = "4G"
            ' 4G is not hex, so both buttons raise a message box. With an empty queue, Answers
            ' clicks OK on each one and records the text twice.
            Assert.Equal({"Invalid hex number", "Invalid hex number"}, New Answers().Run(
                Sub()
                    calc.Button3.PerformClick()
                    calc.Button1.PerformClick()
                End Sub).Said)
            calc.Close()
        End Using
    End Sub

    <Fact>
    Sub AModelWithoutItsLastVertexTablePointerIsInvalid()
        Using f = Open("xbox.map")
            Pick(f, "mode", "weapons\pistol\pistol")
            Poke(f, &HD0 + 104 + 103, 0)
            ' Picking the rifle and then the pistol again makes the form reread the pistol's meta
            ' from the poked file, and that reread raises the message.
            Pick(f, "mode", "weapons\rifle\rifle")
            Assert.Equal({"Invalid model data"}, New Answers().Run(Sub() Pick(f, "mode", "weapons\pistol\pistol")).Said)
        End Using
    End Sub

    <Fact>
    Sub AClassNameAtTheEndOfAMetaIsNoDependency()
        Using f = Open("xbox.map")
            Pick(f, "weap", "weapons\pistol\pistol")
            ' The four bytes go at 0x138, eight bytes before the end of this 320-byte (0x140)
            ' meta. The reread list then holds five entries.
            Poke(f, &H138, Text.Encoding.ASCII.GetBytes("paew"))
            Pick(f, "weap", "weapons\rifle\rifle")
            Pick(f, "weap", "weapons\pistol\pistol")
            Assert.Equal(5, Listed(f).Length)
        End Using
    End Sub

    <Fact>
    Sub CloseEmptiesTheWindow()
        Using f = Open("xbox.map")
            Pick(f, "weap", "weapons\pistol\pistol")
            f.MenuItem12.PerformClick()
            Assert.Equal("Xinject", f.Text)
            Assert.Empty(f.TreeView1.Nodes)
            Assert.Empty(Listed(f))
        End Using
    End Sub

    <Fact>
    Sub WithoutShowDependenciesNoDependencyIsListed()
        Using f = Open("xbox.map")
            f.MenuItem9.PerformClick()
            f.MenuItem10.PerformClick()
            Pick(f, "weap", "weapons\pistol\pistol")
            Assert.Equal({" 0. Lone ID - weap - weapons\rifle\rifle", " 1. Lone ID - Unknown Lone ID"}, Listed(f))
        End Using
    End Sub

    <Fact>
    Sub AboutOpensTheAboutWindow()
        Using f = Open("xbox.map")
            f.MenuItem5.PerformClick()
            Assert.True(f2.Visible)
            Assert.Equal("About", f2.Text)
            f2.Close()
        End Using
    End Sub
End Class
