''' <summary>
''' Runs the built NSPR5110.exe under mono in a scratch copy of its folder, as a user would, answering
''' its dialogs with xdotool. Needs what tests/run starts: PostgreSQL with the ksp database, and Xvfb.
''' </summary>
Public Class NSPR5110Tests
    Implements IDisposable

    Private ReadOnly scratch As String = Directory.CreateTempSubdirectory("NSPR5110").FullName

    Public Sub New()
        Dim top = AppContext.BaseDirectory
        While Not File.Exists(Path.Combine(top, "src", "KSP.vbproj"))
            top = Path.GetDirectoryName(top)
        End While
        For Each built In Directory.GetFiles(Path.Combine(top, "src", "bin", "Debug", "net48"))
            File.Copy(built, Path.Combine(scratch, Path.GetFileName(built)))
        Next
        Output("psql", "-q", "-v", "ON_ERROR_STOP=1", "-h", "localhost", "-U", "ksp", "-d", "ksp", "-c",
               "DELETE FROM T_BATCH WHERE DATE_INPUT BETWEEN '2004-03-23' AND '2004-03-25';" &
               "INSERT INTO T_BATCH (DATE_INPUT, NO_BATCH, NAME_STAFF, TIME_SHIP_WP, TIME_MELT1, TIME_NEUTRALIZE, TIME_MELT2, TIME_SEND," &
               " CHEMICALS_SHIP_WP, CHEMICALS_MELT1, AMPERE_MELT2) VALUES ('2004-03-23', 1, '山田', 10, 20, 30, 40, 5, 1.5, 2.5, 7);" &
               "INSERT INTO T_BATCH (DATE_INPUT, NO_BATCH, COMMENT1, COMMENT2, COMMENT3) VALUES ('2004-03-23', 3, 'c1', 'c2', 'c3');" &
               "INSERT INTO T_BATCH (DATE_INPUT, NO_BATCH, NAME_STAFF) VALUES ('2004-03-24', 2, '佐藤'), ('2004-03-24', 41, '鈴木');")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(scratch, True)
    End Sub

    Private Shared Function Output(file As String, ParamArray args() As String) As String
        Dim start As New ProcessStartInfo(file, args) With {.RedirectStandardOutput = True}
        start.Environment("PGPASSWORD") = "ksp"
        Using program = Process.Start(start)
            Dim text = program.StandardOutput.ReadToEnd()
            program.WaitForExit()
            Assert.True(program.ExitCode = 0 Or file = "xdotool", file & " failed")
            Return text
        End Using
    End Function

    Private Shared Function Windows() As String()
        Return Output("xdotool", "search", "--onlyvisible", "--maxdepth", "1", "--name", "").Split(vbLf, StringSplitOptions.RemoveEmptyEntries)
    End Function

    ''' <summary>Runs NSPR5110.exe with args; the titles of the dialogs it showed, each answered with Enter.</summary>
    Private Function Run(args As String) As List(Of String)
        Dim titles As New List(Of String)
        Dim seen As New HashSet(Of String)(Windows())
        Using program = Process.Start(New ProcessStartInfo("mono", "NSPR5110.exe " & args) With {.WorkingDirectory = scratch})
            Dim deadline = Date.Now.AddSeconds(60)
            While Not program.WaitForExit(300)
                If Date.Now > deadline Then program.Kill()
                For Each window In Windows()
                    If seen.Add(window) Then
                        titles.Add(Output("xdotool", "getwindowname", window).TrimEnd())
                        Threading.Thread.Sleep(500)
                    End If
                    Output("xdotool", "key", "--window", window, "Return")
                Next
            End While
            Assert.Equal(0, program.ExitCode)
        End Using
        Return titles
    End Function

    ''' <summary>The printed sheet: its rows, each split into its cells.</summary>
    Private Function Printed(sheet As String) As String()()
        Return File.ReadAllLines(Path.Combine(scratch, "print", sheet & ".txt")).Select(Function(line) line.Split(vbTab)).ToArray()
    End Function

    Private Function PrintedNothing() As Boolean
        Return Not Directory.Exists(Path.Combine(scratch, "print"))
    End Function

    <Fact>
    Public Sub PrintsTheDaysBatchSheet()
        Assert.Empty(Run("0 2004 3 23"))
        Dim rows = Printed("2004年3月23日")
        Assert.Equal("投入日付：2004年3月23日", rows(2)(1))
        For row = 6 To 45
            Assert.Equal(CStr(row - 5), rows(row - 1)(1))
        Next
        ' Batch 1 on row 6, with its charge time summed; row 7 has only its number, as batch 2 is another day's.
        Assert.Equal({"山田", "", "105"}, rows(5).Skip(2).Take(3))
        ' The first melt's chemicals in column 14, the second melt's ampere in column 24.
        Assert.Equal("2.5", rows(5)(13))
        Assert.Equal("7", rows(5)(23))
        Assert.All(rows(6).Skip(2), Sub(cell) Assert.Equal("", cell))
        ' Batch 3 on row 8, its comments in columns 27 to 29.
        Assert.Equal({"c1", "c2", "c3"}, rows(7).Skip(26).Take(3))
    End Sub

    <Fact>
    Public Sub PreviewsTheDaysBatchSheet()
        Assert.Equal({"2004年3月23日"}, Run("1 2004 3 23"))
        Assert.True(PrintedNothing())
    End Sub

    <Fact>
    Public Sub WarnsWhenTheDayHasNoBatches()
        ' The warning is the program's only dialog with no title.
        Assert.Equal({""}, Run("0 2004 3 25"))
        Assert.True(PrintedNothing())
    End Sub

    <Fact>
    Public Sub ReportsAFailedStart()
        Assert.Equal({"NSPR5110(linit)"}, Run("0"))
        Dim settings = Path.Combine(scratch, "z0database.ini")
        File.WriteAllText(settings, File.ReadAllText(settings).Replace("Port=5432", "Port=1"))
        Assert.Equal({"NSPR5110(linit)"}, Run("0 2004 3 23"))
        Assert.True(PrintedNothing())
    End Sub

    <Fact>
    Public Sub ABatchOver40EndsTheFilledRows()
        Assert.Empty(Run("0 2004 3 24"))
        Dim rows = Printed("2004年3月24日")
        Assert.Equal({"2", "佐藤"}, rows(6).Skip(1).Take(2))
        Assert.Equal("3", rows(7)(1))
        Assert.Equal(8, rows.Length)
    End Sub

    <Fact>
    Public Sub OtherModesBuildTheSheetWithoutOutput()
        Assert.Empty(Run("2 2004 3 23"))
        Assert.True(PrintedNothing())
    End Sub

End Class
