Imports System.Reflection

''' <summary>
''' Answers the windows that a handler opens and waits on, as a user would: each answer goes to
''' the next one that shows. A DialogResult answers a message box, a String is typed into a file
''' dialog, and a Func(Of Form, Boolean) is offered any other window (True when it took it).
''' Said keeps the text of every message box.
''' </summary>
Class Answers
    Public ReadOnly Said As New List(Of String)
    Private ReadOnly queue As New Queue(Of Object)
    Private WithEvents timer As New Timer With {.Interval = 20}

    Sub New(ParamArray answers() As Object)
        For Each a In answers
            queue.Enqueue(a)
        Next
    End Sub

    Function Run(action As Action) As Answers
        timer.Start()
        Try
            action()
        Finally
            timer.Stop()
        End Try
        Return Me
    End Function

    Private Sub timer_Tick(sender As Object, e As EventArgs) Handles timer.Tick
        Dim a = If(queue.Count > 0, queue.Peek(), Nothing)
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
            If Not f.Visible Then Continue For
            If f.GetType().Name = "MessageBoxForm" Then
                Said.Add(Field(f, "msgbox_text"))
                f.DialogResult = If(TypeOf a Is DialogResult, queue.Dequeue(), DialogResult.OK)
                Return
            ElseIf f.GetType().Name = "DialogForm" Then
                Dim dialog = Field(f, "owner")
                Field(dialog, "fileNameComboBox").Text = queue.Dequeue()
                Field(dialog, "openSaveButton").PerformClick()
                Return
            ElseIf TypeOf a Is Func(Of Form, Boolean) AndAlso DirectCast(a, Func(Of Form, Boolean))(f) Then
                queue.Dequeue()
                Return
            End If
        Next
    End Sub

    Private Shared Function Field(o As Object, name As String) As Object
        Dim t = o.GetType()
        Do While t.GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance) Is Nothing
            t = t.BaseType
        Loop
        Return t.GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(o)
    End Function
End Class
