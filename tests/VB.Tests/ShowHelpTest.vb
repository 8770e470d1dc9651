Imports System.IO
Imports Xunit

Public Class ShowHelpTest

    <Fact()>
    Public Sub HelpStartsDocumentExplorerOnTheCollection()
        Dim here As String = AppDomain.CurrentDomain.BaseDirectory
        ' The stubs folder lies five levels above the test output and goes first on PATH, joined
        ' with the Unix separator ':', so a stub is found before any real program of the same
        ' name.
        Dim stubs As String = Path.GetFullPath(Path.Combine(here, "../../../../../stubs"))
        Dim log As String = Path.GetTempFileName()

        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(here, "ShowHelp.exe") & """ HELP")
        psi.UseShellExecute = False
        psi.EnvironmentVariables("PATH") = stubs & ":" & Environment.GetEnvironmentVariable("PATH")
        ' The stub learns from DEXPLORE_LOG where to record the arguments it was started with.
        psi.EnvironmentVariables("DEXPLORE_LOG") = log
        Dim p As Process = Process.Start(psi)
        ' A failure would wait in a message box: end it rather than leave it.
        If Not p.WaitForExit(20000) Then p.Kill()

        Dim i As Integer = 0
        ' The log may still be empty when the process ends, so it is polled up to 50 times at 100
        ' ms, about 5 more seconds.
        While File.ReadAllText(log) = "" AndAlso i < 50
            Threading.Thread.Sleep(100)
            i += 1
        End While
        ' Trim drops the trailing newline or spaces the stub may write.
        Assert.Equal("/helpcol ms-help://Zenvatra.MatrixLibrary", File.ReadAllText(log).Trim())
        File.Delete(log)
    End Sub

End Class
