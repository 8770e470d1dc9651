Imports System.IO
Imports Microsoft.Win32
Imports Xunit

Public Class ELUTest

    <Fact()>
    Public Sub Step3WritesLicxAndLicensesAndRemovesLc()
        Dim here As String = AppDomain.CurrentDomain.BaseDirectory
        ' A random folder under the temp path keeps each run apart; bin holds the copied
        ' assemblies and the target, and out receives what step 3 writes.
        Dim tmp As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Dim binDir As String = Path.Combine(tmp, "bin")
        Dim outDir As String = Path.Combine(tmp, "out")
        Directory.CreateDirectory(binDir)
        Directory.CreateDirectory(outDir)
        File.Copy(Path.Combine(here, "ZenvatraNML.dll"), Path.Combine(binDir, "ZenvatraNML.dll"))
        File.Copy(Path.Combine(here, "Xheo.Licensing.dll"), Path.Combine(binDir, "Xheo.Licensing.dll"))
        ' App.exe is an empty file, and the test relies on its name: the expected output below is
        ' App.exe.licenses.
        File.WriteAllText(Path.Combine(binDir, "App.exe"), "")

        ' Pointing Mono's registry emulation at a folder inside tmp keeps the keys written below
        ' out of any shared registry.
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(tmp, "reg"))
        Dim key As RegistryKey = Registry.LocalMachine.CreateSubKey("SOFTWARE\Zenvatra\ELU")
        key.SetValue("Target Path", Path.Combine(binDir, "App.exe"))
        key.SetValue("Out Dir", outDir)

        ' Target and output folder exist, so step 3 shows none of its message boxes.
        Using form As New ELU.ELUForm
            form.WStep = 2
            ' The form passes through step 2 on its way to step 3, and the assertion checks that
            ' WStep keeps the value 3.
            form.WStep = 3
            Assert.Equal(3, form.WStep)
        End Using

        Dim lines As String() = File.ReadAllLines(Path.Combine(outDir, "licenses.licx"))
        ' Exactly one matching line is required, so a duplicated licx entry fails the test as much
        ' as a missing one.
        Assert.Equal(1, Array.FindAll(lines, Function(l) l = "Zenvatra.MatrixLibrary.Licensing, ZenvatraNML").Length)
        Assert.True(File.Exists(Path.Combine(outDir, "App.exe.licenses")))
        ' lc.exe must be gone from bin once step 3 has run.
        Assert.False(File.Exists(Path.Combine(binDir, "lc.exe")))
    End Sub

End Class
