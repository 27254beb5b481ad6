Module Module1


    Sub Main()


        Try
            'Check to see if any arguments were included on the command line.
            'User could want to tweak your .config, and synchronously update numerous
            'items in the nodes
            'NOTE: enclose path arguments in quotes in case spaces are embedded in them
            If Trim(System.Environment.CommandLine) <> "" Then
                'There are arguments, one could even emmbed them in a batch file for silent running.
                Dim argCmd() As String = System.Environment.GetCommandLineArgs


                ' Element 0 is the program path, so more than two elements means at least two
                ' switches, which run unattended.
                If argCmd.Length > 2 Then
                    Form1.ProcessCommandLine(argCmd)
                ElseIf argCmd.Length > 1 Then
                    ' A single switch cannot describe a full run, so only the usage is shown.
                    MsgBox("Command line usage:" & vbCrLf & _
                     "PSConfigUtil /sourcefile=c:/directory/file1.config OR xml=your.xml " & vbCrLf & _
                     "/targetfile=c:/directory/file2.config [/outputfile=c:/directory/file3.config]" & vbCrLf & _
                     "[/restorefile=c:/directory/file4.config] [/silent]" & vbCrLf & _
                      "[/logfile=c:/directory/file5.log]" & vbCrLf, MsgBoxStyle.Exclamation)
                Else
                    ' Only the program path is present, so open the window modally.
                    Dim mainForm As Form = New Form1
                    mainForm.ShowDialog()
                End If

            End If


        Catch ex As Exception
            MsgBox("Form1_Load error: " & ex.Message)
        End Try

    End Sub

End Module
