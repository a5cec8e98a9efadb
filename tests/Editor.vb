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

    Function TypeNode(f As Form1, cls As String) As TreeNode
        Return f.TreeView1.Nodes.Cast(Of TreeNode).First(Function(n) n.Text.StartsWith(cls & " - "))
    End Function

    Sub Pick(f As Form1, cls As String, name As String)
        f.TreeView1.SelectedNode = TypeNode(f, cls).Nodes.Cast(Of TreeNode).First(Function(n) n.Text = name)
    End Sub

    Function Listed(f As Form1) As String()
        Return f.ListBox1.Items.Cast(Of Object).Select(Function(i) CStr(i)).ToArray()
    End Function
End Module
