' Opens a new Form7 window from a menu item and copies magic1's text into the n2 control of the
' form held by Module1.f7; the other handlers have empty bodies.
Imports Microsoft.Win32

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Each click builds a separate Form7, so repeated clicks open several windows.
    ''' </summary>
    Private Sub MenuItem13_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem13.Click
        ' Declared as Object, so Visible and BringToFront are bound late, at run time.
        Dim inter As Object = New Form7
        inter.visible = True
        inter.BringToFront()
    End Sub

    Private Sub magic1_Click1(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Targets Module1.f7, never any Form7 that MenuItem13_Click creates, since those are not
        ' stored.
        Module1.f7.n2.Text = magic1.Text
    End Sub

    Private Sub offset_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub namebox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub Label2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub Label3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub metasize_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub label1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub ident_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub
#End Region
End Class
