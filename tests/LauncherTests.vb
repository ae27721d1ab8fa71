' Starts the built launcher under mono as its users do and answers its message boxes with xdotool.
' All tests stay in this one class, so they never run in parallel.
Public Class LauncherTests

    ''' <summary>
    ''' Full path to the built launcher in the test output folder, which mono is given to run.
    ''' </summary>
    Private Shared ReadOnly Exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SCMLINK.exe")
    ''' <summary>
    ''' Climbs four folders up from the output folder to the repository's stubs/server folder, which
    ''' is used as the launcher's working directory.
    ''' </summary>
    Private Shared ReadOnly Server As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../stubs/server"))
    ''' <summary>
    ''' Text looked for in the launcher's standard output: expected once the security message is
    ''' accepted, and never after a bad start.
    ''' </summary>
    Private Const Installer As String = "Allow.msi stand-in"

    Private Shared Function Xdotool(ByVal args As String) As String
        Dim p As Process = Process.Start(New ProcessStartInfo("xdotool", args) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        ' Output is read to the end before waiting, so a full pipe cannot block xdotool while the
        ' test waits for it to exit.
        Dim text As String = p.StandardOutput.ReadToEnd()
        p.WaitForExit()
        ' Trimming drops the trailing newline, so a search that finds nothing gives "".
        Return text.Trim()
    End Function

    ' Waits for a window whose title matches the pattern and returns that title, or "" when none comes.
    Private Shared Function WaitForWindow(ByVal pattern As String) As String
        ' Forty tries at 500 ms apart give a window about 20 seconds to appear.
        For i As Integer = 1 To 40
            ' xdotool's own search matches no Korean title, so every title is read and matched here.
            For Each title As String In Xdotool("search --name """" getwindowname %@").Split(ControlChars.Lf)
                If Text.RegularExpressions.Regex.IsMatch(title, pattern) Then Return title
            Next
            Threading.Thread.Sleep(500)
        Next
        Return ""
    End Function

    Private Shared Function Launch(ByVal folder As String, ByVal argument As String) As Process
        ' The executable path is quoted for spaces, but the argument goes through unchanged, so
        ' callers add their own quotes.
        Return Process.Start(New ProcessStartInfo("mono", """" + Exe + """ " + argument) With {
            .WorkingDirectory = folder, .UseShellExecute = False, .RedirectStandardOutput = True})
    End Function

    ' Answers the message box that is open and says whether the launcher then ends.
    Private Shared Function AnswerAndEnds(ByVal launcher As Process) As Boolean
        ' "^OK$" matches only a window titled exactly OK, the message box, and Return presses its
        ' default button.
        Assert.NotEqual("", WaitForWindow("^OK$"))
        Xdotool("key Return")
        ' False means the launcher was still running after 10 seconds; the caller's Finally kills
        ' it.
        Return launcher.WaitForExit(10000)
    End Function

    <Fact>
    Public Sub BadStartShowsMessageAndLoadsNothing()
        ' Covers both no argument at all and one empty quoted argument.
        For Each argument As String In {"", """"""}
            Dim launcher As Process = Launch(Server, argument)
            Try
                Assert.True(AnswerAndEnds(launcher))
                Assert.DoesNotContain(Installer, launcher.StandardOutput.ReadToEnd())
                ' The main form's title starts with CORESCM, so an empty search means it never
                ' opened.
                Assert.Equal("", Xdotool("search --name CORESCM"))
            Finally
                If Not launcher.HasExited Then launcher.Kill()
            End Try
        Next
    End Sub

    <Fact>
    Public Sub StartTrustsServerAndOpensMainProgram()
        ' The expected title text implies the part before the bar reaches the main form as its ID
        ' and the host arrives as an http URL.
        Dim launcher As Process = Launch(Server, """tester|localhost""")
        Try
            Assert.NotEqual("", WaitForWindow("보안파일설치확인"))
            Xdotool("key Return")
            Dim title As String = WaitForWindow("CORESCM")
            Assert.Contains("tester", title)
            Assert.Contains("http://localhost", title)
            ' The main form keeps the process alive, so it is killed before its output can be read
            ' to the end.
            launcher.Kill()
            launcher.WaitForExit()
            Assert.Contains(Installer, launcher.StandardOutput.ReadToEnd())
        Finally
            If Not launcher.HasExited Then launcher.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub ServerWithoutMainProgramShowsErrorAndEnds()
        ' A fresh folder that holds only the copied installer, so no main program can be found
        ' there.
        Dim folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Dim files As String = Path.Combine(folder, "http:/localhost/CoreErpLiteBiz/COREERPDLLSTART")
        Directory.CreateDirectory(files)
        Process.Start("cp", "-p """ + Path.Combine(Server, "http:/localhost/CoreErpLiteBiz/COREERPDLLSTART/Allow.msi") + """ """ + files + """").WaitForExit()
        Dim launcher As Process = Launch(folder, """tester|localhost""")
        Try
            ' The security message first, then the load error.
            Assert.False(AnswerAndEnds(launcher))
            Assert.True(AnswerAndEnds(launcher))
            Assert.Equal("", Xdotool("search --name CORESCM"))
        Finally
            If Not launcher.HasExited Then launcher.Kill()
            Directory.Delete(folder, True)
        End Try
    End Sub

    <Fact>
    Public Sub KnownServerIsTrustedWithoutMessageOrSecondGroup()
        Dim machine As PolicyLevel = Nothing
        Dim levels As IEnumerator = SecurityManager.PolicyHierarchy()
        Do While levels.MoveNext()
            If levels.Current.Label = "Machine" Then machine = levels.Current
        Loop
        ' A launcher run leaves Mono's machine policy empty; start this process's copy afresh.
        machine.RootCodeGroup = New UnionCodeGroup(New AllMembershipCondition(), New PolicyStatement(New NamedPermissionSet("Nothing")))
        machine.RootCodeGroup.AddChild(New UnionCodeGroup(New UrlMembershipCondition("http://known/*"),
            New PolicyStatement(New NamedPermissionSet("FullTrust"))) With {.Name = "SCMknown"})
        Dim form As New SCMLINK.FrmSCMLINK()
        ' The private server field is set by reflection, since the method reads it instead of
        ' taking a parameter.
        GetType(SCMLINK.FrmSCMLINK).GetField("spServerIP", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(form, "known")
        ' Running on a task lets a blocking message box show up as a timeout instead of hanging
        ' the test.
        Dim check As Task(Of Object) = Task.Run(Function() GetType(SCMLINK.FrmSCMLINK).GetMethod("F_CasPool_Setting2",
            Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(form, Nothing))
        Assert.True(check.Wait(10000), "a message box was shown")
        Assert.True(check.Result)
        Dim groups As Integer = 0
        ' Exactly one group by that name means the method found the existing group and added no
        ' second one.
        For Each group As CodeGroup In machine.RootCodeGroup.Children
            If group.Name = "SCMknown" Then groups += 1
        Next
        Assert.Equal(1, groups)
    End Sub

End Class
