' Stand-in for the launcher's outside tools, which can't be had here: the launcher's build lays a
' copy at each path its menus name. When started, it appends its own file name to started.log in
' its own folder and shows a small window titled with that name.
Imports System.IO
Imports System.Windows.Forms

Module Tool
    Sub Main()
        Dim name As String = Path.GetFileName(Application.ExecutablePath)
        File.AppendAllText(Path.Combine(Application.StartupPath, "started.log"), name & Environment.NewLine)
        Application.Run(New Form With {.Text = name, .Width = 240, .Height = 80})
    End Sub
End Module
