' Lets the user retarget one reference in a loaded metadata block. Picking a row in ListBox1
' parses its text to preselect a tag type in tagtypex and a tag name in tagtypex2. Button4 then
' patches that row's identifier bytes in the in-memory metaload array and writes the whole array
' back into the file. The tag tables (this.tag, this.name, this.ident, this.fulltag) and the
' depend and loneid offset lists are shared state that these handlers only read. Each row reads
' Str(index) + ". " + "Dependency - " or "Lone ID - " + a four-character type + " - " + name, and
' both parsers depend on that exact layout.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Holds tag types; choosing one refills tagtypex2.
    ''' </summary>
    Friend WithEvents tagtypex As System.Windows.Forms.ComboBox
    ''' <summary>
    ''' Holds the names of tags of the chosen type, sorted, with "Nulled Out" as the last item.
    ''' </summary>
    Friend WithEvents tagtypex2 As System.Windows.Forms.ComboBox
#End Region

    ''' <summary>
    ''' Untyped flag. While it is zero, or Nothing (which compares equal to 0), a new ListBox1
    ''' selection refills both dropdowns; any other value suppresses that.
    ''' </summary>
    Public listboxchange

    Private Sub ListBox1_SelectedIndexChanged_2(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox1.SelectedIndexChanged
        If listboxchange = 0 Then listbox2change()
    End Sub

    Function listbox2change()

        '================================================================
        'Purpose : to fill dropdown with tag information from selection
        '================================================================
        Dim tagname, temp2, temp3, j, k, l, temp4, temp5, temp6, seditx
        temp4 = 0
        If ListBox1.SelectedIndex >= 0 Then
            temp4 = ListBox1.Items(ListBox1.SelectedIndex)
            tagname = Mid(temp4, 1, 5)
            temp6 = 0
            ' The index before the dot may be a few characters long, so temp6 becomes the position
            ' two past the dot, skipping ". ". Example: in " 3. Dependency - bitm - foo" the dot
            ' is at 3, so temp6 = 5.
            For temp5 = 2 To 5
                If Mid(tagname, temp5, 1) = "." Then
                    temp6 = temp5 + 2
                End If
            Next
            tagname = Mid(temp4, temp6, Len(temp4) - temp6)
            temp2 = Mid(tagname, 1, 4)
            k = 0
            If temp2 = "Depe" Then
                ' "Dependency - " is 13 characters, so k lands on its last character and the type
                ' starts at k+1. In the example k = 17 and the type is characters 18 to 21. "Lone
                ' ID - " is 10 characters.
                k = 13 + temp6 - 1
            End If
            If temp2 = "Lone" Then k = 10 + temp6 - 1
            temp3 = Mid(temp4, k + 1, 4)
            ' k+8 skips the four type characters and " - " to reach the start of the name (25 in
            ' the example). FindString matches by prefix, so the text only needs to begin the
            ' name.
            seditx = Mid(temp4, k + 8, (Len(temp4) - 8) - k)
            ' Setting tagtypex raises its SelectedIndexChanged handler, which also fills
            ' tagtypex2; the list is rebuilt just below either way.
            If tagtypex.FindString(temp3) >= 0 Then tagtypex.SelectedIndex = tagtypex.FindString(temp3)
            tagtypex2.Items.Clear()
            tagtypex2.Sorted = True
            For l = 0 To tagcount1 - 1
                If (this.tag(l) = temp3) Then
                    tagtypex2.Items.Add(this.name(l))
                End If
            Next l
            ' Sorting is switched off before the append so that "Nulled Out" stays at the end
            ' instead of being sorted in.
            tagtypex2.Sorted = False
            tagtypex2.Items.Add("Nulled Out")
            If tagtypex2.FindString(seditx) >= 0 Then tagtypex2.SelectedIndex = tagtypex2.FindString(seditx)
        End If
    End Function

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        swapper()
        swapsave()
    End Sub

    Function swapsave()
        Dim addrez
        ' The offset box is read as hexadecimal.
        addrez = Convert.ToInt64(offset.Text, 16)
        mhandle3 = FreeFile()
        FileOpen(mhandle3, filename1.Text, OpenMode.Binary, OpenAccess.Default, OpenShare.Default)
        mhandlesize3 = LOF(mhandle3)
        ' For a zero-length file the handle is closed and nothing is written or reloaded.
        If mhandlesize3 = 0 Then
            FileClose(mhandle3)
            MsgBox("Empty file")
            Exit Function
        End If
        ' Binary-mode FilePut positions are 1-based, so byte offset addrez is position addrez+1.
        ' The whole metaload array is written from there.
        FilePut(mhandle3, metaload, CInt(addrez) + 1)
        FileClose(mhandle3)
        metaloader(addrez, metasize.Text)
    End Function

    Function swapper()

        'gotta swap these two blocks for the depnencies
        'gotta watch out for the counting of the "index" when it is a dependency index
        Dim temp1, temp, j, newsrc, k, posx, temp2, meta2offset
        Dim newoff, ident2, temper, i, metaoff, temp3, arraycontrol, metasize2, tagname, ident11
        If ListBox1.SelectedIndex >= 0 Then
            posx = ListBox1.SelectedIndex
            arraycontrol = 0
            temp1 = 0
            If ListBox1.SelectedIndex >= 0 Then
                temp1 = ListBox1.Items(ListBox1.SelectedIndex)
                j = 0

                ' Same row parse as listbox2change, scanning up to seven leading characters; temp2
                ' ends at the start of the prefix text.
                temp = Mid(temp1, 1, 7)
                temp2 = 0
                For i = 2 To 7
                    If Mid(temp, i, 1) = "." Then
                        temp2 = i + 2
                    End If
                Next

                temp = Mid(temp1, temp2, Len(temp1) - temp2)
                temp2 = Mid(temp, 1, 4)
                If (temp2 = "Depe") Then
                    ' arraycontrol is 13 for dependency rows and 10 for lone rows. Any value other
                    ' than 13 takes the lone-ID branch below.
                    arraycontrol = 2 * 6 + 1
                End If
                If temp2 = "Lone" Then arraycontrol = 2 * 5

                'fill for srcblock and offset for metaloader
                newsrc = tagtypex.Items(tagtypex.SelectedIndex)
                ' A new type empties the name choice; with no name picked there is nothing to swap.
                If tagtypex2.SelectedIndex < 0 Then Exit Function
                newoff = tagtypex2.Items(tagtypex2.SelectedIndex)

                'get meta for srcblock for identifier swap
                For k = 0 To tagcount1 - 1
                    temp3 = this.tag(k)
                    If (temp3 = newsrc) Then
                        meta2offset = this.name(k)
                        If (meta2offset = newoff) Then
                            metaoff = k
                            Exit For
                        End If
                    End If
                Next
                ' "Nulled Out" matches no entry, so metaoff stays Nothing and becomes "FFFFFFFF".
                If IsNothing(metaoff) Then ident2 = "FFFFFFFF"
                If Not IsNothing(metaoff) Then
                    ident2 = this.ident(metaoff)
                End If
                metasize2 = this.size(metaoff)
                ' tagname takes the fulltag of the last entry of the chosen type; its characters
                ' 17 to 24 supply the eight hex digits in ident11.
                For j = 0 To tagcount1 - 1
                    If this.tag(j) = tagtypex.Items(tagtypex.SelectedIndex) Then
                        tagname = this.fulltag(j)
                    End If
                Next j

                'get tag ident for insertion offset
                'account for dependencies
                'account for lone identifiers

                ident11 = Mid(tagname, 17, 8)
                If arraycontrol = 2 * 6 + 1 Then
                    temp1 = depend(ListBox1.SelectedIndex)

                    ' ident11 is stored byte-reversed, so "12345678" becomes 78 56 34 12 at +0 to
                    ' +3. ident2 goes in string order at +12 to +15.
                    metaload(temp1 + 0) = Convert.ToInt64(Mid(ident11, 7, 2), 16)
                    metaload(temp1 + 1) = Convert.ToInt64(Mid(ident11, 5, 2), 16)
                    metaload(temp1 + 2) = Convert.ToInt64(Mid(ident11, 3, 2), 16)
                    metaload(temp1 + 3) = Convert.ToInt64(Mid(ident11, 1, 2), 16)
                    metaload(temp1 + 2 * 6 + 0) = Convert.ToInt64(Mid(ident2, 1, 2), 16)
                    metaload(temp1 + 2 * 6 + 1) = Convert.ToInt64(Mid(ident2, 3, 2), 16)
                    metaload(temp1 + 2 * 6 + 2) = Convert.ToInt64(Mid(ident2, 5, 2), 16)
                    metaload(temp1 + 2 * 6 + 3) = Convert.ToInt64(Mid(ident2, 7, 2), 16)
                Else 'loneids
                    temper = 0
                    ' When dependency rows are shown they come first in ListBox1, so dependcount
                    ' is subtracted before indexing loneid.
                    If showdepend = True Then temper = dependcount
                    temp1 = loneid(ListBox1.SelectedIndex - temper + 0)
                    ' Lone IDs write the fixed value "58585858" instead of "FFFFFFFF" when "Nulled
                    ' Out" was chosen.
                    If ident2 = "FFFFFFFF" Then ident2 = "58585858"
                    metaload(temp1 + 0) = Convert.ToInt64(Mid(ident2, 1, 2), 16)
                    metaload(temp1 + 1) = Convert.ToInt64(Mid(ident2, 3, 2), 16)
                    metaload(temp1 + 2) = Convert.ToInt64(Mid(ident2, 5, 2), 16)
                    metaload(temp1 + 3) = Convert.ToInt64(Mid(ident2, 7, 2), 16)

                End If

                ListBox1.SelectedIndex = posx
                temper = ""
                If arraycontrol = 2 * 6 + 1 Then
                    temper = "Dependency - "
                Else
                    temper = "Lone ID - "
                End If
                ' Rewrites the row in the layout the parsers expect, so reselecting it preselects
                ' the new type and name.
                ListBox1.Items(ListBox1.SelectedIndex) = Str(posx) + ". " + temper + newsrc + " - " + newoff
            End If


        End If
    End Function

    Private Sub tagtypex_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tagtypex.SelectedIndexChanged
        Dim temp1, j
        temp1 = tagtypex.Items(tagtypex.SelectedIndex)
        tagtypex2.Items.Clear()
        tagtypex2.Sorted = True
        For j = 0 To tagcount1 - 1
            If (this.tag(j) = temp1) Then
                tagtypex2.Items.Add(this.name(j))
            End If
        Next j
        tagtypex2.Sorted = False
        tagtypex2.Items.Add("Nulled Out")
    End Sub

    Private Sub MenuItem3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem3.Click
        ' Cancelling leaves the current file name and loaded data unchanged.
        If OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.Cancel Then Exit Sub
        filename1.Text = OpenFileDialog1.FileName
        loadmap()
    End Sub

    ''' <summary>
    ''' End stops the application immediately, without raising the form's closing events.
    ''' </summary>
    Private Sub MenuItem4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem4.Click
        End
    End Sub

End Class
