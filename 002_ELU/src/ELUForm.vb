' A three-step wizard form that builds a .licenses file for a chosen executable or DLL. The target
' path and output directory are kept in the targetPath, dirName and outDir fields, and in a
' registry key under HKEY_LOCAL_MACHINE so they survive restarts. Step 1 collects these paths, and
' Next steps forward through the WStep property. Entering step 3 calls CreateLicense, which
' updates licenses.licx, extracts the embedded license compiler beside the target, runs it, then
' deletes it. If CreateLicense fails, the wizard falls back to step 2.
Imports Microsoft.Win32.Registry
Imports System.IO
Imports System.Reflection
Imports System.Threading

Public Class ELUForm

    Private dllFileName As String = "ZenvatraNML.DLL"
    Private targetPath As String = ""
    Private dirName As String = ""
    Private outDir As String = ""
    ''' <summary>
    ''' Opened writable at construction and never closed, so the dialog handlers can save "Target
    ''' Path" and "Out Dir" at any time; CreateSubKey returns the key whether it already existed or
    ''' not.
    ''' </summary>
    Private settingsKey As Microsoft.Win32.RegistryKey = LocalMachine.OpenSubKey("SOFTWARE", True).CreateSubKey("Zenvatra\ELU")

    <STAThread()> _
    Public Shared Sub Main()
        Application.Run(New ELUForm)
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' When either value is missing, "C:\" is used as the default.
        targetPath = settingsKey.GetValue("Target Path", "C:\")
        txtTargetPath.Text = targetPath
        dirName = Path.GetDirectoryName(targetPath)

        outDir = settingsKey.GetValue("Out Dir", "C:\")
        txtOutDir.Text = outDir

        ' Assigned through the property rather than mStep, so the buttons and the first group box
        ' are set up by the setter.
        WStep = 1
        'Add any initialization after the InitializeComponent() call

    End Sub

    Private mStep As Integer
    Private totalSteps As Integer = 3

    ''' <summary>
    ''' The setter drives the whole wizard. Next is enabled only below totalSteps and Previous only
    ''' above 1. Entering step 3 runs CreateLicense, and a failure reassigns 2, re-entering the
    ''' setter. Example: from step 2, Next gives 3, CreateLicense returns False, so GroupBox2 is
    ''' shown again with Next re-enabled.
    ''' </summary>
    Public Property WStep() As Integer
        Get
            WStep = mStep
        End Get
        Set(ByVal Value As Integer)
            mStep = Value

            If mStep < totalSteps Then
                cmdNext.Enabled = True
            Else
                cmdNext.Enabled = False
            End If

            If mStep > 1 Then
                cmdPrevious.Enabled = True
            Else
                cmdPrevious.Enabled = False
            End If

            Select Case mStep
                Case 1
                    GroupBox1.BringToFront()
                    Me.lblError.Text = ""
                Case 2
                    GroupBox2.BringToFront()
                Case 3
                    If CreateLicense() Then
                        GroupBox3.BringToFront()
                    Else
                        WStep = 2
                    End If

            End Select
        End Set
    End Property

    ''' <summary>
    ''' Saves the chosen file to the registry and derives dirName, the folder where the compiler is
    ''' later extracted and run.
    ''' </summary>
    Private Sub cmdTarget_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTarget.Click
        If targetPath = "" Then
            OpenFileDialog1.InitialDirectory = System.Windows.Forms.Application.ExecutablePath
        Else
            OpenFileDialog1.InitialDirectory = targetPath
        End If
        OpenFileDialog1.Filter = "Executables *.exe *.dll|*.exe;*dll"
        If OpenFileDialog1.ShowDialog() <> DialogResult.OK Then
            Exit Sub
        End If

        targetPath = OpenFileDialog1.FileName
        txtTargetPath.Text = targetPath

        dirName = Path.GetDirectoryName(targetPath)
        settingsKey.SetValue("Target Path", targetPath)

        ' Fills outDir only when it is empty, and only from a bin folder, without saving it.
        ' Example: C:\proj\bin\App.exe has parent folder "bin" (case-insensitive match), so outDir
        ' becomes C:\proj.
        If outDir = "" Then
            Dim binDir As String = Path.GetDirectoryName(targetPath)
            If String.Compare(Path.GetFileName(binDir), "bin", True) = 0 Then
                outDir = Path.GetDirectoryName(binDir) ' reading inside the bin directory

                txtOutDir.Text = outDir
            End If
        End If


    End Sub

    ''' <summary>
    ''' outDir and the registry take whatever SelectedPath holds once the dialog closes.
    ''' </summary>
    Private Sub cmdOutDir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOutDir.Click

        FolderBrowserDialog1.SelectedPath = outDir
        FolderBrowserDialog1.Description = "Choose the directory in which to place the generated .licenses file."
        FolderBrowserDialog1.ShowNewFolderButton = True
        FolderBrowserDialog1.ShowDialog()

        outDir = FolderBrowserDialog1.SelectedPath

        txtOutDir.Text = outDir
        settingsKey.SetValue("Out Dir", outDir)
    End Sub

    Private Function CreateLicense() As Boolean

        ' The compiler names its output after the target. Example: outDir C:\proj and target
        ' App.exe give C:\proj\App.exe.licenses.
        Dim licensesFile As String = outDir & Path.DirectorySeparatorChar & Path.GetFileName(targetPath) & ".licenses"

        Me.lblError.Text = String.Format("Please wait ...{0}Generating {1} ...", ControlChars.CrLf, licensesFile)
        Me.lblError.Refresh()

        ' A "type, assembly" line in the form the .licx list expects.
        Dim config As String = "Zenvatra.MatrixLibrary.Licensing, " & "ZenvatraNML"

        If targetPath = "" Or outDir = "" Then
            MsgBox("Parameters were not specified.", MsgBoxStyle.Exclamation)
            Return False
        End If

        If Not File.Exists(targetPath) Then
            MsgBox("Path does not exist:" & targetPath, MsgBoxStyle.Exclamation)
            Return False
        End If


        If Not Directory.Exists(outDir) Then
            MsgBox("Directory does not exist:" & outDir, MsgBoxStyle.Exclamation)
            Return False
        End If

        ' Appends the line only when its text does not already appear in the file; an absent file
        ' is created by the append-mode writer.
        Dim licFile As String = outDir & Path.DirectorySeparatorChar & "licenses.licx"
        If (File.Exists(licFile)) Then
            Dim sr As StreamReader = New StreamReader(licFile)
            If sr.ReadToEnd().IndexOf(config) = -1 Then
                sr.Close()
                Dim sw As StreamWriter = New StreamWriter(licFile, True)
                sw.WriteLine(config)
                sw.Close()
            Else : sr.Close()
            End If
        Else
            Dim sw As StreamWriter = New StreamWriter(licFile, True)
            sw.WriteLine(config)
            sw.Close()
        End If

        Dim stream As Stream
        ' The compiler is written next to the target so that /i:ZenvatraNML.dll and the relative
        ' "lc.exe" resolve there once the current directory is changed.
        Dim fstr As New FileStream(dirName & Path.DirectorySeparatorChar & "lc.exe", FileMode.Create)
        ' FileMode.Create overwrites any compiler left there by an earlier run.
        Dim binWriter As New BinaryWriter(fstr)

        Dim asem As [Assembly] = [Assembly].GetExecutingAssembly()
        stream = asem.GetManifestResourceStream("ELU.lc.exe")
        Dim by As Byte = 0
        ' Copies the resource one byte at a time until ReadByte returns -1 at end of stream.
        Dim i As Integer = stream.ReadByte
        While i >= 0

            by = CByte(i)
            binWriter.Write(by)

            i = stream.ReadByte
        End While
        stream.Close()

        binWriter.Close()
        fstr.Close()

        ' From here on, the relative "lc.exe" in Process.Start and File.Delete refers to the
        ' target's folder.
        Directory.SetCurrentDirectory(dirName)


        ' Example: /complist:"C:\proj\licenses.licx" /i:ZenvatraNML.dll /outdir:"C:\proj"
        ' /target:"App.exe".
        Dim args As String = "/complist:""" & outDir & Path.DirectorySeparatorChar & "licenses.licx"" "

        args += "/i:ZenvatraNML.dll "

        args += "/outdir:""" & outDir & """ "
        args += "/target:""" & Path.GetFileName(targetPath) & """ "

        Dim command As String = "lc.exe"

        Dim psi As New ProcessStartInfo(command, args)
        psi.CreateNoWindow = True
        psi.WindowStyle = ProcessWindowStyle.Hidden
        Dim p As Process = Process.Start(psi)

        ' Success means the process exited within 5 seconds; its exit code is not read.
        If p.WaitForExit(5000) Then
            Me.lblResult.Text = String.Format("The {0} file was created successfully.", _
              outDir & Path.DirectorySeparatorChar & Path.GetFileName(targetPath) & ".licenses")
        Else
            Me.lblError.Text = String.Format("The {0} file could not be created. Please verify that a valid license (*.LIC) file is located in the same directory as the executable and try again.", licensesFile)
            p.Kill()

            Me.lblError.Text &= ControlChars.CrLf & ControlChars.CrLf & "Deleting temporary files ."

            ' The killed process may still hold the file, so deletion is retried every 100 ms,
            ' with errors swallowed, until the file is gone.
            Do
                Me.lblError.Text &= "."
                Try
                    File.Delete("lc.exe")
                Catch
                End Try

                Thread.Sleep(100)
            Loop Until Not File.Exists("lc.exe")
            Me.lblError.Text &= ". OK"

            Return False
        End If
        File.Delete("lc.exe")

        Return True


    End Function

    Private Sub cmdPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrevious.Click
        If WStep > 1 Then
            WStep -= 1
        End If
    End Sub

    Private Sub cmdNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNext.Click
        ' The setter already disables Next at step 3, so this bound of 10 is not reached through
        ' the button.
        If WStep < 10 Then
            WStep += 1
        End If
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' Disposing the form closes it and ends Application.Run in Main.
        Me.Dispose()
    End Sub
End Class
