Imports System.IO
Imports WindowsApplication2

''' <summary>
''' Opens the map editor on a fresh copy of a fixture map (written by shared/make-map.py) through
''' File > Open, and picks tags in its tree as a user clicks them.
''' </summary>
Module Editor
    Function Open(map As String) As Form1
        Dim copy = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"), map)
        Directory.CreateDirectory(Path.GetDirectoryName(copy))
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", map), copy)
        Dim f As New Form1
        f.Show()
        Call New Answers(copy).Run(Sub() f.MenuItem3.PerformClick())
        Return f
    End Function

    ' File > Open again on the same map.
    Sub Reopen(f As Form1)
        Call New Answers(f.filename1.Text).Run(Sub() f.MenuItem3.PerformClick())
    End Sub

    Function TypeNode(f As Form1, cls As String) As TreeNode
        Return f.TreeView1.Nodes.Cast(Of TreeNode).First(Function(n) n.Text.StartsWith(cls & " - "))
    End Function

    Sub Pick(f As Form1, cls As String, name As String)
        f.TreeView1.SelectedNode = TypeNode(f, cls).Nodes.Cast(Of TreeNode).First(Function(n) n.Text = name)
    End Sub

    ' Save Meta through its button and save dialog; returns the name that the exports start with
    ' (the dialog adds .data to the name typed).
    Function SaveMeta(f As Form1, Optional name As String = "export") As String
        Dim export = Path.Combine(Path.GetDirectoryName(f.filename1.Text), name)
        Assert.Equal({"Done"}, New Answers(export).Run(Sub() f.Button3.PerformClick()).Said)
        Return export & ".data"
    End Function

    ' Inject Meta through its button, picking the export's .data file; returns what it said.
    Function InjectMeta(f As Form1, export As String, ParamArray answers() As Object) As List(Of String)
        Return New Answers(New Object() {export & ".data"}.Concat(answers).ToArray()).Run(Sub() f.Button1.PerformClick()).Said
    End Function

    ' The bytes of the shown tag's meta, read from the map file.
    Function MapBytes(f As Form1) As Byte()
        Dim map = File.ReadAllBytes(f.filename1.Text)
        Return map.Skip(Convert.ToInt32(f.offset.Text, 16)).Take(CInt(f.metasize.Text)).ToArray()
    End Function

    ' Writes bytes into the map at a position in the shown tag's meta.
    Sub Poke(f As Form1, at As Integer, ParamArray data() As Byte)
        Using map = File.OpenWrite(f.filename1.Text)
            map.Position = Convert.ToInt64(f.offset.Text, 16) + at
            map.Write(data, 0, data.Length)
        End Using
    End Sub

    Function Listed(f As Form1) As String()
        Return f.ListBox1.Items.Cast(Of Object).Select(Function(i) CStr(i)).ToArray()
    End Function
End Module
