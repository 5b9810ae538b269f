''' <summary>
''' Runs the built NewCodes.exe as a user does, on a temporary copy beside a database made from
''' stubs/database.sql, and reads the database with sqlite3 after the program has ended.
''' </summary>
Public Class UpdateTests
    ''' <summary>
    ''' Four levels up from the test binary directory, which is taken to be the repository root
    ''' holding src and stubs.
    ''' </summary>
    Private Shared ReadOnly Root As String = Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "..", "..", "..", ".."))

    ' Every circular's excise duty; 24022090 is changed in 2018 and again in 2023, and the later wins.
    Private Shared ReadOnly HSCodesAfterUpdate As String() = {"22030011|70.0", "22041000|88.0", "24022090|488.0", "27101224|0.79", "27101971|0.1"}

    <Fact>
    Public Sub UpdateAppliesEveryCircularInOrder()
        ' Both queries go to one sqlite3 call, so HSCode rows come first, then CPC rows, with
        ' columns joined by "|".
        Dim rows = RunUpdate("", "SELECT * FROM HSCode ORDER BY 1; SELECT * FROM CPC ORDER BY 2, 3")
        Assert.Equal(HSCodesAfterUpdate.Concat({"SCHEME|5000|INP", "SCHEME|5000|IPT", "SCHEME|7000|INP", "SCHEME|7000|IPT",
                                                "SCHEME|7000|TNP", "SCHEME|8000|INP", "SCHEME|8000|OUT"}), rows)
    End Sub

    <Fact>
    Public Sub FailingStatementsArePassedOverAndTheRestCommitted()
        ' The appended DROP runs after the stub script, so the program starts with no CPC table.
        Dim rows = RunUpdate("DROP TABLE CPC;", "SELECT * FROM HSCode ORDER BY 1")
        Assert.Equal(HSCodesAfterUpdate, rows)
    End Sub

    Private Shared Function RunUpdate(extraSql As String, query As String) As String()
        ' Takes the first NewCodes.exe found at any depth under src/bin; if none is found,
        ' indexing throws.
        Dim exe = Directory.GetFiles(Path.Combine(Root, "src", "bin"), "NewCodes.exe", SearchOption.AllDirectories)(0)
        ' Each run works in a new temporary directory, so the build output and other runs stay
        ' untouched.
        Dim dir = Directory.CreateTempSubdirectory("newcodes").FullName
        For Each source In Directory.GetFiles(Path.GetDirectoryName(exe))
            File.Copy(source, Path.Combine(dir, Path.GetFileName(source)))
        Next
        Directory.CreateDirectory(Path.Combine(dir, "Database"))
        ' The schema script, plus any extra SQL, is piped through standard input to create the
        ' database.
        Run("sqlite3", "Database/lanveza.db3", File.ReadAllText(Path.Combine(Root, "stubs", "database.sql")) & extraSql, dir)
        ' xvfb-run -a supplies a virtual display on a free server number so the program can run
        ' without a screen.
        Run("xvfb-run", "-a mono NewCodes.exe", "", dir)
        ' Dropping empty entries removes the blank piece left by the final newline.
        Return Run("sqlite3", "Database/lanveza.db3 """ & query & """", "", dir).Split(vbLf, StringSplitOptions.RemoveEmptyEntries)
    End Function

    Private Shared Function Run(command As String, arguments As String, input As String, dir As String) As String
        Dim info As New ProcessStartInfo(command, arguments) With {.WorkingDirectory = dir, .RedirectStandardInput = True, .RedirectStandardOutput = True}
        ' Makes Mono match file paths regardless of case and separator.
        info.Environment("MONO_IOMAP") = "all"
        Using p = Process.Start(info)
            ' Closing standard input ends the piped script, so sqlite3 can finish.
            p.StandardInput.Write(input)
            p.StandardInput.Close()
            Assert.True(p.WaitForExit(120000), command & " did not exit")
            Assert.Equal(0, p.ExitCode)
            Return p.StandardOutput.ReadToEnd()
        End Using
    End Function
End Class
