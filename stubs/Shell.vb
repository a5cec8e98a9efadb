' Stand-in for Visual Basic's Shell, compiled into the launcher: under Mono, Interaction.Shell
' does not find a path written with backslashes, so this turns them into the platform's
' separator and hands on to Microsoft.VisualBasic.Interaction.Shell.
Module ShellStandIn
    Function Shell(ByVal PathName As String, ByVal Style As AppWinStyle) As Integer
        Return Interaction.Shell(PathName.Replace("\"c, IO.Path.DirectorySeparatorChar), Style)
    End Function
End Module
