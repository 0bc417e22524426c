' Runs the tool's database jobs end to end against a local server process. The DbStandIn fixture
' loads the schema into its own folder, starts the server on a free port, waits until it listens
' and seeds the lookup rows the tests expect. xUnit builds the fixture once for the class, so
' every test shares one server and its data. Each test takes its own tool copy from Tool, writes
' input with Input, runs the job with RunExe and checks the .out columns with Field or the tables
' with Exec.
Imports System.Data.SqlClient

' The import tool's database jobs (ZV, HOST1, HOST2, VV), run as processes against the SQL Server
' stand-in (stubs/tds), which the fixture starts on a free port of 127.0.0.1 with the schema
' shipped in ImportTool/Schema.
Public Class DbStandIn
    Implements IDisposable
    ''' <summary>
    ''' One fresh folder per fixture holds the server's db files and every tool copy, and Dispose
    ''' deletes it whole.
    ''' </summary>
    Public ReadOnly Dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "dbjobs" & Guid.NewGuid().ToString("N"))
    Public ReadOnly Port As Integer
    Private ReadOnly server As Diagnostics.Process

    Public Sub New()
        ' Binding to port 0 lets the system pick a free port, which is read and then released so
        ' the server can bind it.
        Dim l As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        l.Start()
        Port = CType(l.LocalEndpoint, Net.IPEndPoint).Port
        l.Stop()
        IO.Directory.CreateDirectory(IO.Path.Combine(Dir, "db"))
        Dim script As String = IO.Path.Combine(Root(), "stubs", "tds", "tds_server.py")
        Dim schema = IO.Directory.GetFiles(IO.Path.Combine(Root(), "ImportTool", "Schema"), "*.sql")
        ' The --load run fills the db folder from all schema .sql files and is awaited, so the
        ' server started next finds the tables.
        Python({script, "db", "--load"}.Concat(schema).ToArray()).WaitForExit()
        server = Python(script, "db", Port.ToString())
        ' Blocks until the server prints its first line, so the seeding below does not connect
        ' before it listens.
        server.StandardOutput.ReadLine() ' listening
        server.BeginErrorReadLine()
        ' Contract VV-1001 belongs to partner 12345, which the ZV test expects back as 000012345
        ' for a blank partner.
        Exec("EDOKA_ZV", "Insert vv (nevvg00, nrpar00) values (@p0, @p1)", "VV-1001", 12345)
        ' Each array is passed whole as the ParamArray, so its three items bind to @p0, @p1 and
        ' @p2; the Host1 test's FP0001 and FP0002 come from the first two rows.
        For Each r In {({"kontoauszug", "", "FP0001"}), ({"kontoauszug", "defined", "FP0002"}), ({"xfermon", "", "FP0003"})}
            Exec("Coldabgleich", "Insert AVQ_DokType (mailingproduct, ordertype, Doktype) values (@p0, @p1, @p2)", r)
        Next
        ' Address A100 maps to partner 000004711, which Host1 expects in column 22; A200 has no
        ' row.
        Exec("Coldabgleich", "Insert AVQ_PnrMapping (adressid, nrpar00) values (@p0, @p1)", "A100", "000004711")
    End Sub

    Private Function Python(ParamArray args() As String) As Diagnostics.Process
        ' Each argument is wrapped in double quotes and joined with spaces; running in Dir makes
        ' the relative "db" resolve to Dir's db folder.
        Return Diagnostics.Process.Start(New Diagnostics.ProcessStartInfo("python3", String.Join(" ", args.Select(Function(a) """" & a & """"))) With {
            .WorkingDirectory = Dir, .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
    End Function

    Public Function Conn(catalog As String) As String
        Return "Data Source=127.0.0.1," & Port & ";Initial Catalog=" & catalog & ";User ID=t;Password=t"
    End Function

    Public Function Exec(catalog As String, sql As String, ParamArray values() As Object) As DataTable
        ' Fill opens and closes the connection itself, and an Insert leaves the table empty.
        ' Values bind by position, the first one as @p0.
        Using c As New SqlConnection(Conn(catalog)), cmd As New SqlCommand(sql, c), a As New SqlDataAdapter(cmd)
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            Dim dt As New DataTable
            a.Fill(dt)
            Return dt
        End Using
    End Function

    ''' <summary>A copy of the built tool in its own folder, its Parameters.xml pointed at the stand-in and the folder.</summary>
    Public Function Tool(name As String, Optional zvCatalog As String = "EDOKA_ZV") As String
        Dim d As String = IO.Path.Combine(Dir, name)
        IO.Directory.CreateDirectory(d)
        Return CopyImportTool(d, d, "127.0.0.1,14330", "127.0.0.1," & Port, "Catalog=EDOKA_ZV", "Catalog=" & zvCatalog)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The server is stopped and awaited first so its files in db are released before the
        ' folder is deleted.
        server.Kill()
        server.WaitForExit()
        IO.Directory.Delete(Dir, True)
    End Sub
End Class

Public Class ImportDbJobTests
    Implements IClassFixture(Of DbStandIn)
    Private ReadOnly db As DbStandIn

    Public Sub New(fixture As DbStandIn)
        db = fixture
    End Sub

    ''' <summary>Writes lines of '@$@'-separated fields f0, f1 … with the given fields set, and returns the file.</summary>
    Private Function Input(exe As String, count As Integer, ParamArray lines()() As Object) As String
        ' The input lies next to the exe copy, and the job's output is read from the same path
        ' plus .out.
        Dim file As String = IO.Path.Combine(IO.Path.GetDirectoryName(exe), "in.txt")
        ' set_ holds index/value pairs and every other field keeps its placeholder: with count 3
        ' and {1, "x"} the line is f0@$@x@$@f2.
        IO.File.WriteAllLines(file, lines.Select(Function(set_)
                                                     Dim f = Enumerable.Range(0, count).Select(Function(i) "f" & i).ToArray()
                                                     For i As Integer = 0 To set_.Length - 1 Step 2
                                                         f(CInt(set_(i))) = CStr(set_(i + 1))
                                                     Next
                                                     Return String.Join("@$@", f)
                                                 End Function))
        Return file
    End Function

    Private Function Field(outFile As String, line As Integer, index As Integer) As String
        ' Line and column are 0-based; a missing line or column throws and so fails the test.
        Return IO.File.ReadAllText(outFile).Split({vbCrLf}, StringSplitOptions.None)(line).Split(ControlChars.Tab)(index)
    End Function

    Private Function ZvLine(partner As String, contract As String) As Object()
        ' Field 12's 12345 comes out as 123.45 in column 21, and field 10's date as 15.03.2026
        ' 00:00:00 in column 20.
        Return {10, "2026-03-15", 12, "12345", 13, partner, 15, contract, 18, "1969-12-31"}
    End Function

    <Fact>
    Public Sub ZvLooksUpBlankPartnerNumbersThroughTheProcedure()
        Dim exe As String = db.Tool("zv")
        ' Four lines: a blank partner with the seeded contract, a blank partner with an unknown
        ' one, a given partner, and the two dates swapped so column 20 comes from field 18.
        Dim file As String = Input(exe, 19, ZvLine("", "VV-1001"), ZvLine("", "VV-9999"), ZvLine("777", "VV-1001"),
                                   {10, "1969-12-31", 12, "5", 13, "777", 18, "2026-03-16"})
        Assert.Contains("Anzahl Datensätze geschrieben:4", RunExe(exe, "ZV", file))
        Assert.Equal("000012345", Field(file & ".out", 0, 13)) ' found, padded to nine digits
        Assert.Equal("", Field(file & ".out", 1, 13))          ' the procedure's 0: not found
        Assert.Equal("777", Field(file & ".out", 2, 13))       ' given, not looked up
        Assert.Equal("123.45", Field(file & ".out", 0, 21))
        Assert.Equal("15.03.2026 00:00:00", Field(file & ".out", 0, 20))
        Assert.Equal("16.03.2026 00:00:00", Field(file & ".out", 3, 20)) ' no result_file_timestamp: result_ad
        Assert.Contains("bulk insert tmpzv from '" & file & ".out'", IO.File.ReadAllText(IO.Path.Combine(IO.Path.GetDirectoryName(exe), "ZV_Scriptfile.sql")))
    End Sub

    <Fact>
    Public Sub ZvLeavesThePartnerBlankWhenTheLookupFails()
        Dim exe As String = db.Tool("zvfail", "EDOKA") ' a database without the procedure: a TDS error
        Dim file As String = Input(exe, 19, ZvLine("", "VV-1001"))
        Assert.Contains("Anzahl Datensätze geschrieben:1", RunExe(exe, "ZV", file))
        Assert.Equal("", Field(file & ".out", 0, 13))
    End Sub

    Private Function HostLine(product As String, meta As String, order As String, adress As String, Optional valor As String = "") As Object()
        ' With product kontoauszug and an empty order the document id is D-kontoauszug; field 24
        ' gives the load id L7 that the Host2 scripts use.
        Return {1, "D-" & product & order, 5, product, 7, "2026-03-15", 8, "2026-03-15 23:30:00", 13, valor, 17, adress, 22, meta, 23, order, 24, "L7"}
    End Function

    <Fact>
    Public Sub Host1SetsDocumentTypeAndDeliveringPartnerFromTheMappings()
        Dim exe As String = db.Tool("host1")
        Dim file As String = Input(exe, 25, HostLine("kontoauszug", "", "", "A100"), HostLine("kontoauszug", "STMT", "", "A200"),
                                   HostLine("xfermon", "xfermon", "TRANSFER", "A100"), HostLine("depfee", "INTR", "INTR", "A100"),
                                   HostLine("unbekannt", "", "", "A100"))
        Assert.Contains("Anzahl Datensätze geschrieben:5", RunExe(exe, "HOST1", file))
        Dim out As String = file & ".out"
        Assert.Equal({"FP0001", "FP0002", "FP9991", "FP9997", "FP9999"}, Enumerable.Range(0, 5).Select(Function(i) Field(out, i, 18)))
        Assert.Equal("000004711", Field(out, 0, 22))
        Assert.Equal("0", Field(out, 1, 22)) ' address not in AVQ_PnrMapping
    End Sub

    <Fact>
    Public Sub Host2WritesInsertAndUpdateScriptsForValorNumbers()
        Dim exe As String = db.Tool("host2")
        ' Only the first and third lines carry a valor, hence two records; product O'x checks that
        ' quotes are doubled in the SQL, and fields 15 and 12 keep their placeholders f15 and f12.
        Dim file As String = Input(exe, 25, HostLine("kontoauszug", "", "", "A100", "CH0012345"), HostLine("x", "", "", "A100"), HostLine("O'x", "", "", "A100", "778899"))
        Assert.Contains("Anzahl Datensätze geschrieben:2", RunExe(exe, "HOST2", file))
        Dim dir As String = IO.Path.GetDirectoryName(exe)
        Dim insert As String() = IO.File.ReadAllLines(IO.Path.Combine(dir, "HOST2_insert_all.sql"))
        Assert.Equal({"insert tmp_valor (dokumentid, partnernr, transaktion, valorennr, loadid) values ('D-kontoauszug','f15','f12','CH0012345','L7')",
                      "insert tmp_valor (dokumentid, partnernr, transaktion, valorennr, loadid) values ('D-O''x','f15','f12','778899','L7')", "Go"},
                     insert)
        ' The .out file holds the same two insert lines without the closing Go.
        Assert.Equal(insert.Take(2), IO.File.ReadAllLines(file & ".out"))
        Assert.Equal("Update host_dokument_data set valorennr='778899' where dokumentid='D-O''x' and loadid='L7'", IO.File.ReadAllLines(IO.Path.Combine(dir, "HOST2_update_all.sql"))(1))
    End Sub

    <Fact>
    Public Sub VvInsertsContractsWithRunningKeys()
        Dim exe As String = db.Tool("vv")
        Dim file As String = IO.Path.Combine(IO.Path.GetDirectoryName(exe), "vv.xml")
        Dim contract = Function(nr As String, partner As String) "<vertrag><nevvg00>" & nr & "</nevvg00><nrpar00>" & partner & "</nrpar00><bezeichnung>Depot " & nr & "</bezeichnung><eroeffnet>2020-01-31</eroeffnet></vertrag>"
        IO.File.WriteAllText(file, "<export><result><header><created>2026-03-15</created></header><resultcontent>" &
                             contract("VV-1", "123456789") & contract("VV-2", "4711") & "</resultcontent></result></export>")
        Dim out As String = RunExe(exe, "VV", file)
        Assert.Contains("Anzahl Datensätze importiert:2", out)
        ' The fixture seeds vv only in EDOKA_ZV, so the EDOKA keys here start at 0 in insert
        ' order.
        Dim rows As DataTable = db.Exec("EDOKA", "Select NRVVG00, nevvg00, nrpar00, bezeichnung, NRSPR00 from vv Order By NRVVG00")
        Assert.Equal({"0|VV-1|12346789|Depot VV-1|1", "1|VV-2|4711|Depot VV-2|1"},
                     rows.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)))
    End Sub
End Class
