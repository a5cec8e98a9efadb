Option Explicit On
''' <summary>
''' The progress window that checkdepend and checkloneids show while they scan a meta.
''' </summary>
Public Class Form4
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
End Class
