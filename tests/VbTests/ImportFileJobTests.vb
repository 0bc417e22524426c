' The import tool's file jobs, run as a user runs them: <exe> <Typ> <inputfile>, on a copy of the
' exe whose Parameters.xml points TMPPath at a folder of the test's own.
Public Class ImportToolCopy
    Implements IDisposable
    Public ReadOnly Dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "ImportFileJobTests_" & Guid.NewGuid().ToString("N"))
    Public ReadOnly TmpPath As String = IO.Path.Combine(Dir, "tmp")
    Public ReadOnly Exe As String = IO.Path.Combine(Dir, "ImportTool.exe")
    ' The tool reads and writes its files in the Windows code page it was written for.
    Public Shared ReadOnly Ansi As Text.Encoding = Text.Encoding.GetEncoding(1252)

    Public Sub New()
        IO.Directory.CreateDirectory(TmpPath)
        CopyImportTool(Dir, TmpPath)
    End Sub

    ''' <summary>Writes the lines (CR LF) as the input file of a run and returns its path.</summary>
    Public Function Input(name As String, ParamArray lines() As String) As String
        Dim file As String = IO.Path.Combine(Dir, name)
        IO.File.WriteAllText(file, String.Join(vbCrLf, lines) & vbCrLf, Ansi)
        Return file
    End Function

    ''' <summary>The lines of a written file (read byte for byte, a BOM included), all ending in CR LF.</summary>
    Public Shared Function Lines(file As String) As String()
        Dim parts() As String = Ansi.GetString(IO.File.ReadAllBytes(file)).Split({vbCrLf}, StringSplitOptions.None)
        Assert.Equal("", parts.Last())
        Return parts.Take(parts.Length - 1).ToArray()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        IO.Directory.Delete(Dir, True)
    End Sub
End Class

Public Class ImportFileJobTests
    Implements IClassFixture(Of ImportToolCopy)
    Private ReadOnly tool As ImportToolCopy

    Public Sub New(copy As ImportToolCopy)
        tool = copy
    End Sub

    ' A record of n quoted fields <tag>0 … <tag>(n-1), with the "i=value" changes put in.
    Private Shared Function Record(n As Integer, tag As String, changes As String) As String()
        Dim f() As String = Enumerable.Range(0, n).Select(Function(i) tag & i).ToArray()
        For Each o As String In changes.Split({";"c}, StringSplitOptions.RemoveEmptyEntries)
            f(CInt(o.Split("="c)(0))) = o.Substring(o.IndexOf("="c) + 1)
        Next
        Return f
    End Function

    Private Shared Function Line(typ As String, f() As String) As String
        Dim sep As String = If({"DOK", "DOKS", "EDEXBL", "EDEXBL1", "MFS"}.Contains(typ), ",", "@$@")
        Return """" & String.Join("""" & sep & """", f) & """"
    End Function

    ' Template: tab-separated columns written as "|"; #i is field i of the record, * any value.
    Private Shared Sub AssertColumns(template As String, f() As String, actual As String)
        Dim want() As String = template.Split("|"c), got() As String = actual.Split(ControlChars.Tab)
        Assert.Equal(want.Length, got.Length)
        For i As Integer = 0 To want.Length - 1
            Dim w As String = want(i)
            If w.StartsWith("#") Then w = f(CInt(w.Substring(1)))
            If w <> "*" Then Assert.True(w = got(i), $"column {i}: expected '{w}', got '{got(i)}' in {actual}")
        Next
    End Sub

    ' Each type, run twice on two records (the first with the changes, the second plain), writes
    ' <input>.out and adds one bulk insert line to <TMPPath>\<Typ>_Scriptfile.sql per run.
    <Theory>
    <InlineData("BL", "tmpbl1", 17, "7=Zürich", "#1|#7|#8|#9|#10|#11|#12|#13|#14|#15|#16|", "")>
    <InlineData("BL1", "tmpbl1", 14, "", "#0|#1|#2|#3|#5|#6|#10|#11|#12|#13|", "")>
    <InlineData("EDOKA", "tmpbl1", 19, "", "#0|#1|#2|#3|#4|#5|#6|#7|#9|#10|#12|#13|#14|#15|#18|", "")>
    <InlineData("HOST", "tmphost", 21, "3=Zürich;7=2024-01-05;8=2024-02-06;12=2024-01-05 23:30:00;18=05-01-2024;19= X1 ¦ Y1 ",
        "#1|#2|Zürich|#4|#5|#6|20240105|20240206|X1|Y1|#9|#10|#11|05.01.2024 23:30:00|#13|#14|#15|20240105|#0|#20|*|#1|#2|||||||||",
        "#1|#2|#3|#4|#5|#6|#7|#8|#19||#9|#10|#11|#12|#13|#14|#15|#18|#0|#20|*|#1|#2|||||||||")>
    <InlineData("HOSTMINI", "tmphost", 18, "7=2024-01-05", "#1|20240105|#9|#1|", "#1|#7|#9|#1|")>
    <InlineData("HOST1MINI", "tmphost", 24, "9=2024-01-05;15= a15 ", "a15|20240105|#1|a15|", "#15|#9|#1|#15|")>
    <InlineData("DOK", "dokumenttyp", 11, "", "#0|#1|#2|#3|#4|#5|#6|#7|#8|#9|#10|", "")>
    <InlineData("DOKS", "dokumenttyp", 7, "2=True", "#0|#1|1|#3|#4|#5|#6|", "#0|#1|0|#3|#4|#5|#6|")>
    <InlineData("EDEXBL", "dokumenttyp", 18, "12=True", "#0|#1|#2|#3|#4|#5|#6|#7|#8|#9|#10|#11|1|#13|#14|#15|#16|#17|", "#0|#1|#2|#3|#4|#5|#6|#7|#8|#9|#10|#11|0|#13|#14|#15|#16|#17|")>
    <InlineData("EDEXBL1", "dokumenttyp", 32, "", "#0|#1|#2|#3|#4|#5|#6|#7|#8|#9|#10|#11|#12|#13|#14|#15|#16|#17|#18|#19|#20|#21|#22|#23|#24|#25|#26|#27|#28|#29|#30|#31|", "")>
    <InlineData("MFS", "dokumenttyp", 12, "7=True", "#0|#1|#2|#3|#4|#5|#6|1|#8|#9|#10|#11|", "#0|#1|#2|#3|#4|#5|#6|0|#8|#9|#10|#11|")>
    Public Sub FileJobWritesOutLinesAndBulkInsertLine(typ As String, table As String, n As Integer, changes As String, first As String, second As String)
        Dim a() As String = Record(n, "a", changes), b() As String = Record(n, "b", "")
        Dim input As String = tool.Input(typ & ".txt", Line(typ, a), Line(typ, b))
        Dim script As String = IO.Path.Combine(tool.TmpPath, typ & "_Scriptfile.sql")
        IO.File.Delete(script)

        For run As Integer = 1 To 2
            Dim out As String = RunExe(tool.Exe, typ, input)
            Assert.Contains("Anzahl Datensätze geschrieben:2", out)
        Next

        Dim outLines() As String = ImportToolCopy.Lines(input & ".out")
        Assert.Equal(2, outLines.Length)
        AssertColumns(first, a, outLines(0))
        AssertColumns(If(second = "", first, second), b, outLines(1))
        Dim bulk As String = """bulk insert " & table & " from '" & input & ".out' with (FIELDTERMINATOR = '\t',ROWTERMINATOR = '\n', codepage='850')"""
        Assert.Equal({bulk, bulk}, ImportToolCopy.Lines(script))
    End Sub

    ' HOST's date layouts and the split of field 19 on '¦', one record per case.
    <Fact>
    Public Sub HostConvertsDateLayoutsAndSplitsField19()
        Dim cases As String()() = {
            New String() {"7=;12=2024-03-13 08:15:00;18=31122023;19=X2", "|13.03.2024 08:15:00|20231231|X2|"},
            New String() {"7= ;12=2024-12-31 23:59:59;18=2023-12-31;19=   ", " |31.12.2024 23:59:59|20231231||"},
            New String() {"7=20240105;12=2024/02/03T04.05.06;18=;19= ¦Y", "20240105|03.02.2024 04:05:06|||"}}
        Dim records = cases.Select(Function(c, i) Record(21, "r" & i & "_", c(0))).ToArray()
        Dim input As String = tool.Input("branches.txt", records.Select(Function(r) Line("HOST", r)).ToArray())

        RunExe(tool.Exe, "HOST", input)

        Dim outLines() As String = ImportToolCopy.Lines(input & ".out")
        Assert.Equal(cases.Length, outLines.Length)
        For i As Integer = 0 To cases.Length - 1
            ' columns: format_date(7), Format_Archiv_date(12), format_date1(18), field 19 in two parts
            Dim got() As String = outLines(i).Split(ControlChars.Tab)
            Assert.Equal(cases(i)(1), String.Join("|", got(6), got(13), got(17), got(8), got(9)))
        Next
    End Sub

    ' What a user gets from a wrong type, a missing input file and a missing file argument.
    <Fact>
    Public Sub ArgumentErrorsPrintTheirMessagesAndWriteNothing()
        Dim missing As String = IO.Path.Combine(tool.Dir, "missing.txt")
        Dim existing As String = tool.Input("any.txt", "x")
        Dim runs = {
            ({"XYZ", existing}, "Inputfile  nicht vorhandne."),
            ({"BL", missing}, "Inputfile " & missing & " nicht vorhandne."),
            ({"HOST", missing}, "Inputfile " & missing & " nicht vorhandne."),
            ({"HOST"}, "Fehlende Anzahl Argumente (Typ, Anzahl, Inputfilename)")}
        For Each r In runs
            Dim out As String = RunExe(tool.Exe, r.Item1)
            Assert.Equal(r.Item2 & Environment.NewLine & "Fehlerhaft abgebrochen." & Environment.NewLine, out)
        Next
        Assert.False(IO.File.Exists(existing & ".out") OrElse IO.File.Exists(missing & ".out"))
        Assert.Empty(IO.Directory.GetFiles(tool.TmpPath, "XYZ*"))
    End Sub
End Class
