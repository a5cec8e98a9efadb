Option Explicit On
''' <summary>
''' Inject Meta's Fix Missing dialog. Form1.Button1_Click fills it for a reference whose tag the
''' map lacks, waits until it is hidden and then reads the class and name chosen here.
''' </summary>
Public Class Form5
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Private Sub tagtypex_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tagtypex.SelectedIndexChanged
        ' The main window's type nodes hold the tags of each class, e.g. "bitm - Bitmap".
        Dim node As TreeNode
        tagtypex2.Items.Clear()
        For Each node In f1.TreeView1.Nodes
            If Mid(node.Text, 1, 4) = tagtypex.Text Then
                For Each tagnode As TreeNode In node.Nodes
                    tagtypex2.Items.Add(tagnode.Text)
                Next
            End If
        Next
        tagtypex2.Items.Add("Nulled Out")
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Hide()
    End Sub

    Private Sub Form5_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Form1 reuses this one window, so closing it only hides it.
        e.Cancel = True
        Hide()
    End Sub
End Class
