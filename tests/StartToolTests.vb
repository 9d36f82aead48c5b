''' <summary>
''' Replaces the message box with a recorder, so the tests can read each prompt and script each
''' answer while they call StartTool.main with argument arrays. The last test starts the stub CATIA
''' session as a separate process and runs two matching-version calls against it.
''' </summary>
Module MsgBoxRecorder
    Public ReadOnly Prompts As New List(Of String)
    Public ReadOnly Answers As New Queue(Of MsgBoxResult)

    ' Shadows Interaction.MsgBox by name: records the prompt and gives the scripted answer, Cancel when none is left.
    Function MsgBox(Prompt As Object, Optional Buttons As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional Title As Object = Nothing) As MsgBoxResult
        Prompts.Add(CStr(Prompt))
        Return If(Answers.Count > 0, Answers.Dequeue(), MsgBoxResult.Cancel)
    End Function
End Module

Public Class StartToolTests
    Public Sub New()
        ' xUnit builds a new instance for each test, so each test starts with no recorded prompts.
        Prompts.Clear()
    End Sub

    <Fact>
    Public Sub OtherThanFourArgumentsShowsOnlyTheUsage()
        StartTool.main({"5", "28", "3"})
        Assert.Equal(1, Prompts.Count)
        Assert.Contains("4. Pfad der zu ladenen Datei", Prompts(0))
    End Sub

    <Fact>
    Public Sub WithoutCatiaRetryAsksAgainAndCancelEnds()
        Answers.Enqueue(MsgBoxResult.Retry)
        StartTool.main({"5", "28", "3", "part.CATPart"})
        ' One Retry answer, then Cancel from the empty queue, gives exactly two prompts.
        Assert.Equal(2, Prompts.Count)
        Assert.All(Prompts, Sub(p) Assert.EndsWith("Bitte öffnen Sie CATIA V5 R28 SP3.", p))
    End Sub

    <Fact>
    Public Sub RunningCatiaOpensTheFileOnlyForItsOwnVersion()
        Dim runtime = IO.Path.Combine(IO.Path.GetTempPath(), "CNEXT")
        ' The running executable is copied under the name CNEXT and started with the stub
        ' assembly's path as its first argument.
        IO.File.Copy(Process.GetCurrentProcess().MainModule.FileName, runtime, True)
        Dim start As New ProcessStartInfo(runtime, """" & GetType(INFITF.Session).Assembly.Location & """ 5 28 3") With {
            .UseShellExecute = False, .RedirectStandardOutput = True}
        Dim file = GetType(StartToolTests).Assembly.Location
        Using cnext = Process.Start(start)
            Try
                ' Waits for the ready line, so the session is offered over IPC before StartTool
                ' attaches.
                cnext.StandardOutput.ReadLine()
                StartTool.main({"5", "28", "4", file})
                StartTool.main({"5", "28", "3", file})
            Finally
                ' Killing the session closes its output, so ReadToEnd below returns.
                cnext.Kill()
                cnext.WaitForExit()
            End Try
            Assert.Equal(1, Prompts.Count)
            Assert.EndsWith("Bitte schließen sie alle CATIA-Instanzen und öffnen Sie CATIA V5 R28 SP4.", Prompts(0))
            Assert.Equal("Opened " & file, cnext.StandardOutput.ReadToEnd().Trim())
        End Using
    End Sub
End Class
