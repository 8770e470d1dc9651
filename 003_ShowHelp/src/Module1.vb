''' <summary>
''' Acts on the first command-line argument: with none or HELP it opens a help collection in a
''' viewer, with SITE or BUYIT it opens a web page, and otherwise it does nothing; launch errors
''' appear in a message box.
''' </summary>
Module Module1

    Sub main(ByVal args() As String)

        ' Length is tested first so OrElse never indexes an empty array; matching is
        ' case-sensitive, so "help" does nothing.
        If args.Length = 0 OrElse args(0) = "HELP" Then
            Try
                Dim oHelp As New System.Diagnostics.Process
                oHelp.StartInfo.FileName = "dexplore.exe"
                oHelp.StartInfo.Arguments = "/helpcol ms-help://Zenvatra.MatrixLibrary"
                'This line will just start this process.
                oHelp.Start()
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try

        ElseIf args(0) = "SITE" Then
            Try
                ' Passing a URL to Process.Start leaves the shell to pick the handler.
                System.Diagnostics.Process.Start("http://www.matrixvendor.example/")
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try

        ElseIf args(0) = "BUYIT" Then
            Try
                System.Diagnostics.Process.Start("http://www.matrixvendor.example/NET/buyit.htm")
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try

        End If
    End Sub
End Module
