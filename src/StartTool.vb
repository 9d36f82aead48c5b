''' <summary>
''' Opens a file in a running CATIA session only if that session's version, release and service pack
''' match the command-line arguments. main stores the four arguments in module fields and calls
''' loadDokument until it returns True. loadDokument counts running CNEXT processes with
''' isCatiaRunning, attaches to the running application and compares its system configuration with
''' those fields. On a match it opens the file; otherwise a Retry/Cancel dialog decides whether the
''' loop tries again or ends.
''' </summary>
Module StartTool
    Dim version As String
    Dim release As String
    Dim sp As String
    Dim file As String
    Dim CATIA As INFITF.Application
    Sub main(ByVal sArgs() As String)
        Dim bErfolgreich As Boolean = False
        Console.WriteLine("Das Dokument wird geladen...")
        If sArgs.Length <> 4 Then
            MsgBox("Es müssen genau vier Parameter beim start übergeben werden." & vbNewLine &
                    "1. CATIA-Version" & vbNewLine &
                    "2. CATIA-Release" & vbNewLine &
                    "3. CATIA-Service-Pack" & vbNewLine &
                    "4. Pfad der zu ladenen Datei")
            Exit Sub
        End If
        version = sArgs(0)
        release = sArgs(1)
        sp = sArgs(2)
        file = sArgs(3)

        ' Each pass counts processes and reads the configuration again, so the user can start or
        ' swap CATIA between prompts.
        Do Until bErfolgreich

            bErfolgreich = loadDokument()

        Loop

    End Sub
    Private Function isCatiaRunning() As Integer
        Dim processes As System.Diagnostics.Process() = System.Diagnostics.Process.GetProcesses()
        Dim count As Integer = 0

        For Each process In processes

            ' Reading ProcessName can throw for a process that has already exited; such processes
            ' are skipped and not counted.
            Try

                If process.ProcessName.Equals("CNEXT") Then
                    count = count + 1
                End If

            Catch ex As Exception

            End Try
        Next

        Return count


    End Function

    Private Function loadDokument() As Boolean
        Dim bVersionOK As Boolean = False
        Dim iCatiaInstanzen As Integer = isCatiaRunning()
        Dim response As Microsoft.VisualBasic.MsgBoxResult
        If iCatiaInstanzen > 0 Then
            ' GetObject with no path attaches to an already running instance; with several CNEXT
            ' processes, this code does not choose which one it gets.
            CATIA = GetObject(, "CATIA.Application")
            ' These are exact string comparisons, so an argument of "05" does not match a value of
            ' "5".
            If version.Equals(CATIA.SystemConfiguration.Version.ToString) Then
                If release.Equals(CATIA.SystemConfiguration.Release.ToString) Then
                    If sp.Equals(CATIA.SystemConfiguration.ServicePack.ToString) Then
                        bVersionOK = True
                    End If
                End If
            End If
            If bVersionOK Then
                CATIA.Documents.Open(file)
                Return True
            End If
        End If

        response = Nothing

        If iCatiaInstanzen = 0 Then
            response = MsgBox("Es konnte keine gültige CATIA-Instanz geladen werden." & vbNewLine & "Bitte öffnen Sie CATIA V" & version & " R" & release & " SP" & sp & ".",
                               MsgBoxStyle.RetryCancel, "Check-Out")
        ElseIf Not iCatiaInstanzen = 0 And Not bVersionOK Then
            response = MsgBox("Es konnte keine gültige CATIA-Instanz geladen werden." & vbNewLine & "Bitte schließen sie alle CATIA-Instanzen und öffnen Sie CATIA V" & version & " R" & release & " SP" & sp & ".",
                               MsgBoxStyle.RetryCancel, "Check-Out")
        End If

        If response = vbRetry Then
            Return False
        ElseIf response = vbCancel Then
            ' True also ends the loop in main when the user cancels, without opening the file.
            Return True
        End If

        Return False
    End Function

End Module
