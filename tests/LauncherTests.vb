Imports System.IO
Imports H2MKv2

''' <summary>
''' Starts a tool program from the launcher menu and checks that File &gt; Close disposes the
''' window.
''' </summary>
Public Class LauncherTests
    <Fact>
    Sub ToolMenuItemStartsItsProgram()
        Dim log = Path.Combine(Application.StartupPath, "Programs/halo/hht/started.log")
        File.Delete(log)
        Using f As New Form1
            f.Show()
            f.hht.PerformClick()
        End Using
        Dim waited = 0
        ' The program's log may appear only after the click returns, so the test polls every 100
        ' ms for about 20 seconds.
        Do Until File.Exists(log) OrElse waited > 20000
            Threading.Thread.Sleep(100)
            waited += 100
        Loop
        Assert.Equal("hht.exe", File.ReadAllText(log).Trim())
    End Sub

    <Fact>
    Sub FileCloseClosesTheWindow()
        Dim f As New Form1
        f.Show()
        f.close.PerformClick()
        Assert.True(f.IsDisposed)
    End Sub
End Class
