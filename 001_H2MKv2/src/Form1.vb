''' <summary>
''' Launcher form: each Click handler starts one external program from a fixed path under the
''' Programs folder beside the running executable, so the tools must be deployed in that folder
''' layout.
''' </summary>
Public Class Form1

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Shell starts the process and returns its process ID without waiting for it to finish, so the
    ''' form stays responsive and the ID is discarded; if the executable is missing, Shell throws
    ''' and nothing here catches it.
    ''' </summary>
    Private Sub hht_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles hht.Click
        ' The four handlers that launch from Programs\halo use MinimizedFocus, which starts the
        ' tool minimized but focused, while every later handler uses NormalFocus.
        Shell(Application.StartupPath & "\Programs\halo\hht\hht.exe", AppWinStyle.MinimizedFocus)
    End Sub

    Private Sub hmt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles hmt.Click
        Shell(Application.StartupPath & "\Programs\halo\hmt\hmt.exe", AppWinStyle.MinimizedFocus)
    End Sub

    Private Sub sparkedit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles sparkedit.Click
        Shell(Application.StartupPath & "\Programs\halo\sparkedit\sparkedit.exe", AppWinStyle.MinimizedFocus)
    End Sub

    Private Sub xinject_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles xinject.Click
        Shell(Application.StartupPath & "\Programs\halo\xinject\xinject.exe", AppWinStyle.MinimizedFocus)
    End Sub

    Private Sub adi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles adi.Click
        ' NormalFocus opens the tool in a normal window with focus; these handlers read from
        ' Programs\halo2 rather than Programs\halo.
        Shell(Application.StartupPath & "\Programs\halo2\adi\adi.exe", AppWinStyle.NormalFocus)
    End Sub

    Private Sub chtwor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chtwor.Click
        Shell(Application.StartupPath & "\Programs\halo2\ch2r\ch2r.exe", AppWinStyle.NormalFocus)
    End Sub

    Private Sub dotHalo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dotHalo.Click
        Shell(Application.StartupPath & "\Programs\halo2\dotHalo\dothalo.exe", AppWinStyle.NormalFocus)
    End Sub

    Private Sub htwox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles htwox.Click
        Shell(Application.StartupPath & "\Programs\halo2\h2x\h2x.exe", AppWinStyle.NormalFocus)
    End Sub

    Private Sub insolence_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles insolence.Click
        Shell(Application.StartupPath & "\Programs\halo2\insolence\insolence.exe", AppWinStyle.NormalFocus)
    End Sub


    Private Sub prometheus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles prometheus.Click
        Shell(Application.StartupPath & "\Programs\halo2\prometheus\prometheus.exe", AppWinStyle.NormalFocus)
    End Sub


    Private Sub xapienC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Shell(Application.StartupPath & "\Programs\halo2\xapienc\xapienc.exe", AppWinStyle.NormalFocus)
    End Sub

    Private Sub serenity_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles serenity.Click
        ' Patching tools each sit in their own subfolder under Programs\Patching.
        Shell(Application.StartupPath & "\Programs\Patching\Serenity\Serenity.exe", AppWinStyle.NormalFocus)
    End Sub

    Private Sub ppfmake_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ppfmake.Click
        Shell(Application.StartupPath & "\Programs\Patching\ppfstudio\ppfstudio.exe", AppWinStyle.NormalFocus)
    End Sub

    Private Sub ppfpatch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ppfpatch.Click
        ' The lowercase patching here differs from the Patching used above; Windows paths are
        ' normally case-insensitive, so both resolve to the same folder.
        Shell(Application.StartupPath & "\Programs\patching\ppfomatic\ppfomatic.exe", AppWinStyle.NormalFocus)
    End Sub

    Private Sub encrypto_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles encrypto.Click
        ' Signing tools each sit in their own subfolder under Programs\Signing, and like the
        ' others they are launched by a path fixed at compile time.
        Shell(Application.StartupPath & "\Programs\Signing\encrypto\encrypto.exe", AppWinStyle.NormalFocus)
    End Sub

    Private Sub close_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles close.Click
        ' The field close hides Form.Close, so the form's own Close is reached through MyBase.
        MyBase.Close()
    End Sub

    Private Sub xboxLive_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Shell(Application.StartupPath & "\Programs\Signing\xbl\xbl.exe", AppWinStyle.NormalFocus)
    End Sub

End Class
