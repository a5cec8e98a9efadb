Option Explicit On
''' <summary>
''' Mass Swap: swaps every entry of the main window's list that equals the one picked here to the
''' class and tag chosen in the main window's lower drop-downs, then writes the meta once.
''' </summary>
Public Class Form3
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    ' The list text without its number: " 3. Dependency - bitm - a\b" gives "Dependency - bitm - a\b".
    Private Function entry(ByVal item As Object) As String
        Return Mid(item, InStr(item, ". ") + 2)
    End Function

    Private Sub Form3_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        For Each item As Object In f1.ListBox1.Items
            If Not ListBox1.Items.Contains(entry(item)) Then ListBox1.Items.Add(entry(item))
        Next
        If f1.ListBox1.SelectedIndex >= 0 Then ListBox1.SelectedItem = entry(f1.ListBox1.SelectedItem)
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If ListBox1.SelectedIndex < 0 Then Exit Sub
        Dim i
        ' Selecting entries must not refill the drop-downs that hold the swap target.
        f1.listboxchange = 1
        For i = 0 To f1.ListBox1.Items.Count - 1
            If entry(f1.ListBox1.Items(i)) = ListBox1.SelectedItem Then
                f1.ListBox1.SelectedIndex = i
                f1.swapper()
            End If
        Next
        f1.listboxchange = 0
        f1.swapsave()
        Close()
    End Sub
End Class
