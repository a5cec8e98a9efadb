' Provides a hex calculator: n1 and n2 are parsed as base-16 64-bit integers, and their sum or
' difference goes to result in hex. n2 starts with Form1's magic1 text, read through the shared
' f1. Three buttons reverse the byte order of an eight-digit hex value in a box, so values can be
' switched between byte orders around the arithmetic.
Option Explicit On
Public Class Form7
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Private Sub Form7_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' f1 must already hold the Form1 instance; if it is Nothing, this line throws when the
        ' form loads.
        n2.Text = f1.magic1.Text
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        ' Empty inputs are skipped; text that is not valid hex is reported.
        If Len(n1.Text) = 0 Or Len(n2.Text) = 0 Then Exit Sub
        Dim n1lng, n2lng As Object
        Try
            ' Base 16 accepts at most 16 hex digits, so a bad digit or a longer string ends in the
            ' Catch.
            n1lng = Convert.ToInt64(n1.Text, 16)
            n2lng = Convert.ToInt64(n2.Text, 16)
        Catch
            MsgBox("Invalid hex number")
            Exit Sub
        End Try
        result.Text = Hex(n1lng + n2lng)
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If Len(n1.Text) = 0 Or Len(n2.Text) = 0 Then Exit Sub
        Dim n1lng, n2lng As Object
        Try
            n1lng = Convert.ToInt64(n1.Text, 16)
            n2lng = Convert.ToInt64(n2.Text, 16)
        Catch
            MsgBox("Invalid hex number")
            Exit Sub
        End Try
        ' A negative difference shows in two's complement: 1 minus 2 gives FFFFFFFFFFFFFFFF.
        result.Text = Hex(n1lng - n2lng)
    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        ' Left-pads with zeros to eight digits, then reverses the four two-digit bytes; for
        ' example 1234 becomes 00001234 and then 34120000.
        Do While (Len(n1.Text) < 8)
            n1.Text = CType("0" & n1.Text, String)
        Loop
        n1.Text = CType(Mid(n1.Text, 7, 2) & Mid(n1.Text, 5, 2) & Mid(n1.Text, 3, 2) & Mid(n1.Text, 1, 2), String)
    End Sub

    Private Sub n1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles n1.TextChanged

    End Sub

    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        ' Same byte swap as Button5, applied to n2.
        Do While (Len(n2.Text) < 8)
            n2.Text = CType("0" & n2.Text, String)
        Loop
        n2.Text = CType(Mid(n2.Text, 7, 2) & Mid(n2.Text, 5, 2) & Mid(n2.Text, 3, 2) & Mid(n2.Text, 1, 2), String)
    End Sub

    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7.Click
        ' Same byte swap, applied to result so a computed value can be read in the other byte
        ' order.
        Do While (Len(result.Text) < 8)
            result.Text = CType("0" & result.Text, String)
        Loop
        result.Text = CType(Mid(result.Text, 7, 2) & Mid(result.Text, 5, 2) & Mid(result.Text, 3, 2) & Mid(result.Text, 1, 2), String)
    End Sub

    Private Sub result_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles result.TextChanged

    End Sub

    Private Sub Form7_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

    End Sub
End Class
