' Runs the built UserLog.exe under mono in a fresh log folder.
Public Class UserLogTests
    ''' <summary>
    ''' Each test instance gets its own random temp folder, created here so it can serve as the
    ''' working directory.
    ''' </summary>
    Dim Folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
    ''' <summary>
    ''' This is where the tests expect the log: a subfolder named after the user inside the folder
    ''' passed as the first argument.
    ''' </summary>
    Dim LogFile As String = Path.Combine(Folder, Environment.UserName, Environment.UserName & ".log")

    Function Run(ParamArray Args() As String) As Process
        Dim Info As New ProcessStartInfo("mono") With {.WorkingDirectory = Folder}
        ' The path climbs four levels from the test output folder to the Debug build under src.
        Info.ArgumentList.Add(Path.Combine(AppContext.BaseDirectory, "../../../../src/bin/Debug/net48/UserLog.exe"))
        For Each Arg In Args : Info.ArgumentList.Add(Arg) : Next
        Return Process.Start(Info)
    End Function

    ' A run that shows a box never ends unless the box is answered.
    Sub Ends(Run As Process)
        Assert.True(Run.WaitForExit(30000))
        Assert.Equal(0, Run.ExitCode)
    End Sub

    Sub AnswerBox()
        ' The command waits for a visible UserLog window and presses Return; timeout ends it after
        ' 60 seconds if no box appears, giving a nonzero exit code.
        Dim Answer = Process.Start("timeout", "60 xdotool search --sync --onlyvisible --name UserLog key Return")
        Answer.WaitForExit()
        Assert.Equal(0, Answer.ExitCode)
    End Sub

    <Fact> Sub LogsOneLinePerRun()
        Ends(Run(Folder, "1", "0"))
        Ends(Run(Folder, "2", "0"))
        Dim Lines = File.ReadAllLines(LogFile)
        Assert.Equal(2, Lines.Length)
        ' The second field is the type argument, so "1" from the first run.
        Assert.Matches("^" & Environment.MachineName & ",1,\d{4}-\d\d-\d\d \d\d:\d\d:\d\d$", Lines(0))
    End Sub

    <Fact> Sub NoArgumentsWritesNothing()
        Ends(Run())
        ' Even the per-user subfolder must not be created.
        Assert.Empty(Directory.GetFileSystemEntries(Folder))
    End Sub

    <Fact> Sub UnreadableArgumentsShowBoxAndLogTypeZero()
        Dim Logging = Run(Folder, "x", "0")
        AnswerBox()
        Ends(Logging)
        Assert.StartsWith(Environment.MachineName & ",0,", File.ReadAllLines(LogFile).Single())
    End Sub

    <Fact> Sub FileErrorsShownOnlyWhenAsked()
        ' A directory at the log file's path makes the write fail.
        Directory.CreateDirectory(LogFile)
        ' A last argument of 0 must end without a box; 1 must show one.
        Ends(Run(Folder, "1", "0"))
        Dim Logging = Run(Folder, "1", "1")
        AnswerBox()
        Ends(Logging)
    End Sub
End Class
