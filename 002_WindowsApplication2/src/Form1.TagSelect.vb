' Handles picking a node in the tag tree and filling the form with that tag's details. When a tag
' node is picked, the form locks its controls and finds the tag by name and parent type code. It
' then shows the tag's fields, decodes its class codes into the three combo boxes, chooses a magic
' value, loads the metadata and runs type-specific loaders. Picking a top-level type node clears
' the fields and shrinks the form. The handler relies on shared state such as loaded, this,
' tagcount1, selectedtag, bsp and map, and identbytes must already hold at least four elements.
Option Strict Off
Option Explicit On
Partial Public Class Form1
Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code "
	Friend WithEvents magic1 As System.Windows.Forms.TextBox
	Friend WithEvents TreeView1 As System.Windows.Forms.TreeView
	Friend WithEvents Button3 As System.Windows.Forms.Button
	Friend WithEvents tagtype1 As System.Windows.Forms.ComboBox
	Friend WithEvents tagtype2 As System.Windows.Forms.ComboBox
    Friend WithEvents tagtype3 As System.Windows.Forms.ComboBox
    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
	Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents namebox As System.Windows.Forms.TextBox
    Friend WithEvents metasize As System.Windows.Forms.TextBox
    Friend WithEvents rawdata As System.Windows.Forms.Label
    Friend WithEvents rawdata2 As System.Windows.Forms.Label
	Friend WithEvents Button1 As System.Windows.Forms.Button
	Friend WithEvents Button5 As System.Windows.Forms.Button
	Friend WithEvents Button6 As System.Windows.Forms.Button
#End Region 
    ''' <summary>
    ''' When set, checkdepend and checkloneids run after metaloader for each selected tag.
    ''' </summary>
    Dim showdepend As Boolean
    Dim showlone As Boolean
	Dim bsp As bspmain
    Dim identbytes() As Object
    Dim map As mapinfo
    ''' <summary>
    ''' Count of the top-level type nodes; only the first tagtypecount tree nodes are compared when
    ''' deciding whether a pick is a type node.
    ''' </summary>
    Dim tagtypecount
	''' <summary>
	''' Returns the chosen path, or Nothing if the dialog closes with no file. Clearing FileName
	''' first stops a previous path from being returned after a cancel.
	''' </summary>
	Public Function openfile()
        OpenFileDialog1.FileName = ""
        OpenFileDialog1.ShowDialog()
        If OpenFileDialog1.FileName = "" Then Exit Function
        openfile = OpenFileDialog1.FileName
    End Function
    Private Sub TreeView1_AfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeView1.AfterSelect
        ' Nothing is loaded yet, so there is no tag data to show.
        If loaded = 0 Then Exit Sub
        Dim z, x, i, ax, az, aa, hexmagic, ab, w, b
        x = TreeView1.selectednode.text
        z = -1
        ab = TreeView1.selectednode.index
        ' z becomes the index of a top-level node whose text matches the pick. It stays -1 for
        ' anything else, which is then handled as a tag.
        For i = 0 To tagtypecount - 1
            If x = TreeView1.Nodes.Item(i).Text Then
                z = i
            End If
        Next i
        If z = -1 Then
            ' Locks the tree and buttons while loading; enable() at the end of this branch unlocks
            ' them.
            disable()
            ' The parent's first four characters are the type code. Matching on name and type
            ' together separates tags that share a name across types. With no match, selectedtag stays 0
            ' and the first tag is shown.
            ab = Mid(TreeView1.SelectedNode.Parent.Text, 1, 4)
            ListBox1.Items.Clear()
            tagtype1.Enabled = True
            tagtype2.Enabled = True
            tagtype3.Enabled = True
            selectedtag = 0
            For ax = 0 To tagcount1 - 1
                If this.name(ax) = x And this.tag(ax) = ab Then selectedtag = ax : Exit For
            Next ax
            namebox.Text = this.name(selectedtag)
            ' Caps typing at the current name length, so an edit can't make the name longer.
            namebox.MaxLength = Len(namebox.Text)
            offset.Text = Hex(this.offset(selectedtag))
            ident.Text = this.ident(selectedtag)
            az = 0
            ' az is the first tag with this ident. With duplicate idents it can differ from selectedtag,
            ' and the az row's fulltag and size are what get used.
            For ax = 0 To tagcount1 - 1
                If this.ident(ax) = ident.Text Then az = ax : Exit For
            Next ax
            Dim ident1xx(3), val, str, str1, str2, magicloader
            ' Splits the ident into four two-digit hex bytes, e.g. "E1A40001" gives 225, 164, 0,
            ' 1. The ident needs all eight hex digits, because an empty piece makes the conversion
            ' throw.
            ident1xx(0) = Mid(ident.Text, 1, 2)
            ident1xx(1) = Mid(ident.Text, 3, 2)
            ident1xx(2) = Mid(ident.Text, 5, 2)
            ident1xx(3) = Mid(ident.Text, 7, 2)

            identbytes(0) = Convert.ToInt64(ident1xx(0), 16)
            identbytes(1) = Convert.ToInt64(ident1xx(1), 16)
            identbytes(2) = Convert.ToInt64(ident1xx(2), 16)
            identbytes(3) = Convert.ToInt64(ident1xx(3), 16)
            Dim snda, bitmap, modeld, bspd, mod2d
            z = 0
            snda = 0 : bitmap = 0 : modeld = 0 : bspd = 0 : mod2d = 0
            ' Grows the form to show the detail area; the type-node branch shrinks it back to 340.
            Me.Height = "528"
            ' The fulltag holds three groups of eight hex digits, and each group decodes to four
            ' characters. For example, "6D6F6465" gives 109, 111, 100, 101, which is "mode". The
            ' first group goes to tagtype3, the second to tagtype2 and the third to tagtype1.
            val = this.fulltag(az)
            str = Mid(val, 1, 8)
            str1 = Mid(val, 9, 8)
            str2 = Mid(val, 17, 8)
            Dim srr(3) As Byte
            srr(0) = Convert.ToInt64(Mid(str, 1, 2), 16)
            srr(1) = Convert.ToInt64(Mid(str, 3, 2), 16)
            srr(2) = Convert.ToInt64(Mid(str, 5, 2), 16)
            srr(3) = Convert.ToInt64(Mid(str, 7, 2), 16)
            magicloader = Chr(srr(0)) + Chr(srr(1)) + Chr(srr(2)) + Chr(srr(3))
            ' FindString returns -1 when no entry starts with the text, and the selection is then
            ' left as it was.
            w = tagtype3.FindString(magicloader)
            If w >= 0 Then tagtype3.SelectedIndex = w
            srr(0) = Convert.ToInt64(Mid(str1, 1, 2), 16)
            srr(1) = Convert.ToInt64(Mid(str1, 3, 2), 16)
            srr(2) = Convert.ToInt64(Mid(str1, 5, 2), 16)
            srr(3) = Convert.ToInt64(Mid(str1, 7, 2), 16)
            magicloader = Chr(srr(0)) + Chr(srr(1)) + Chr(srr(2)) + Chr(srr(3))
            w = tagtype2.FindString(magicloader)
            If w >= 0 Then tagtype2.SelectedIndex = w
            srr(0) = Convert.ToInt64(Mid(str2, 1, 2), 16)
            srr(1) = Convert.ToInt64(Mid(str2, 3, 2), 16)
            srr(2) = Convert.ToInt64(Mid(str2, 5, 2), 16)
            srr(3) = Convert.ToInt64(Mid(str2, 7, 2), 16)
            magicloader = Chr(srr(0)) + Chr(srr(1)) + Chr(srr(2)) + Chr(srr(3))
            w = tagtype1.FindString(magicloader)
            If w >= 0 Then tagtype1.SelectedIndex = w
            If tagtype2.FindString(str1) >= 0 Then
                tagtype2.Select(tagtype2.FindString(str1), 1)
            End If
            If tagtype1.FindString(str2) >= 0 Then
                tagtype1.Select(tagtype1.FindString(str2), 1)
            End If
            ' Only the last decoded group, the one shown in tagtype1, sets these flags, so at most
            ' one of them is 1.
            If magicloader = "snd!" Then snda = 1
            If magicloader = "bitm" Then bitmap = 1
            If magicloader = "mode" Then modeld = 1
            If magicloader = "sbsp" Then bspd = 1
            If magicloader = "mod2" Then mod2d = 1
            ' For sbsp tags, the magic comes from the bsp entry with the same ident, left-padded
            ' to eight hex digits, e.g. 1A2B becomes "00001A2B". With no match hexmagic stays
            ' empty and is padded to "00000000".
            If bspd = 1 Then
                For b = 0 To bsp.count - 1
                    If ident.Text = bsp.ident(b) Then
                        hexmagic = Hex(bsp.magic(b))
                        Exit For
                    End If
                Next b
                While Len(hexmagic) < 8
                    hexmagic = "0" & hexmagic
                End While
                magic1.Text = hexmagic
            Else
                magic1.Text = map.magic
            End If
            ' Reset on each selection before the loaders run.
            rawdata.Text = 0
            rawdata2.Text = 0
            aa = Convert.ToInt64(offset.Text, 16)
            ' When the az size is not positive, the selectedtag row's size is used instead.
            If this.size(az) > 0 Then
                metasize.Text = this.size(az)
                If this.size(az) > 0 Then
                    ' Version "0500" maps get the sound, bitmap and mode loaders. Other versions
                    ' load only when the tag is not a bitmap, and only mod2 gets an extra loader.
                    ' Each extra loader runs after checkreflexives with the same offset and size.
                    If map.version = "0500" Then
                        metaloader(aa, this.size(az))
                        If showdepend = True Then checkdepend(this.size(az))
                        If showlone = True Then checkloneids(this.size(az))
                        If snda = 1 Then
                            checkreflexives(aa, this.size(az))
                            sounddata(this.size(az))
                        End If
                        If bitmap = 1 Then
                            checkreflexives(aa, this.size(az))
                            bitmapdata(this.size(az))
                        End If
                        If modeld = 1 Then
                            checkreflexives(aa, this.size(az))
                            modeldata(aa, this.size(az))
                        End If
                    ElseIf bitmap = 0 Then
                        metaloader(aa, this.size(az))
                        If showdepend = True Then checkdepend(this.size(az))
                        If showlone = True Then checkloneids(this.size(az))
                        If mod2d = 1 Then
                            checkreflexives(aa, this.size(az))
                            modeldata2(aa, this.size(az))
                        End If
                    End If
                    ' Records which row's size drove the loading.
                    z = az
                End If
            Else
                ' Same loading as above but keyed on selectedtag's size. Here checkdepend and
                ' checkloneids run after the mod2 loader instead of before it.
                metasize.Text = this.size(selectedtag)
                If this.size(selectedtag) > 0 Then
                    If map.version = "0500" Then
                        metaloader(aa, this.size(selectedtag))
                        If showdepend = True Then checkdepend(this.size(selectedtag))
                        If showlone = True Then checkloneids(this.size(selectedtag))
                        metasize.Text = this.size(selectedtag)
                        If snda = 1 Then
                            checkreflexives(aa, this.size(selectedtag))
                            sounddata(this.size(selectedtag))
                        End If
                        If bitmap = 1 Then
                            checkreflexives(aa, this.size(selectedtag))
                            bitmapdata(this.size(selectedtag))
                        End If
                        If modeld = 1 Then
                            checkreflexives(aa, this.size(selectedtag))
                            modeldata(aa, this.size(selectedtag))
                        End If
                    ElseIf bitmap = 0 Then
                        metaloader(aa, this.size(selectedtag))
                        If mod2d = 1 Then
                            checkreflexives(aa, this.size(selectedtag))
                            modeldata2(aa, this.size(selectedtag))
                        End If
                        If showdepend = True Then checkdepend(this.size(selectedtag))
                        If showlone = True Then checkloneids(this.size(selectedtag))
                    End If
                    z = selectedtag
                End If
            End If
            ' Runs whether or not any metadata was loaded, so the controls are always unlocked
            ' again.
            enable()
        Else
            ' A type node has no single tag, so its fields are cleared. Only tagtype1 is disabled;
            ' tagtype2 and tagtype3 keep their state.
            namebox.Text = ""
            namebox.MaxLength = 0
            ListBox1.Items.Clear()
            tagtype1.Enabled = False
            offset.Text = ""
            ident.Text = ""
            metasize.Text = ""
            Me.Height = "340"
        End If
    End Sub
    ''' <summary>
    ''' Both routines switch the same six controls and return no value; callers use them as
    ''' statements.
    ''' </summary>
    Function enable()
        TreeView1.Enabled = True
        Button5.Enabled = True
        Button3.Enabled = True
        Button1.Enabled = True
        Button4.Enabled = True
        Button6.Enabled = True
    End Function
    Function disable()
        TreeView1.Enabled = False
        Button5.Enabled = False
        Button3.Enabled = False
        Button1.Enabled = False
        Button4.Enabled = False
        Button6.Enabled = False
    End Function
End Class
