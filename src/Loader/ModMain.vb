' Runs one import routine, chosen by the type given on the command line. Most routines read the
' file named by argumente.inputfilename, split each line either on "@$@" or on "," between quotes,
' and pick fields by position. They write those fields tab-terminated to a .out file beside the
' input and append a matching bulk insert statement to a per-type script file under
' params.TMPPath. The ZV routine also fills missing partner numbers through a stored procedure.
' HOST1 uses two mapping tables loaded into module fields before its loop, and HOST2 writes insert
' and update statements in batches of 10000. The VV routine reads an XML data set and inserts its
' fourth table row by row, drawing a new key per row from the target table.
Imports System.Data.SqlClient

Namespace Loader
Module ModMain

    ''' <summary>
    ''' Raw command-line arguments, including the program path in the first slot, handed to
    ''' clsArgs.CheckArgs before any routine runs.
    ''' </summary>
    Dim arg() As Object = Environment.GetCommandLineArgs()
    ''' <summary>
    ''' Counts rows inserted by ImportTableToSQL; nothing in this module resets it, so it totals
    ''' across calls.
    ''' </summary>
    Dim counter As Integer = 0
    Dim argumente As New clsArgs
    Dim params As New Parameters
    ''' <summary>
    ''' Counts rows inserted by insert_vv_data; VV_Verarbeitung prints it after the import.
    ''' </summary>
    Dim VVCounter As Integer = 0
    ''' <summary>
    ''' Filled by import_HOST1 and import_HOST2 before their read loops. Set_Doktype filters this
    ''' table, so it must be loaded before that helper runs, or the Select call fails on the missing
    ''' columns.
    ''' </summary>
    Dim DokType As New DataTable
    ''' <summary>
    ''' Filled together with DokType; Get_PartnerZusteller filters it by adressid and reads nrpar00,
    ''' so both columns must be present in the loaded table.
    ''' </summary>
    Dim PnrMapping As New DataTable
    ''' <summary>
    ''' Validates the arguments first; on failure it prints a message and ends without touching any
    ''' file. The type is compared upper-cased, so "host1" selects the same routine as "HOST1", and
    ''' each type string selects at most one routine.
    ''' </summary>
    Sub Main()
        If argumente.CheckArgs(arg) = False Then
            Console.WriteLine("Fehlerhaft abgebrochen.")
            Exit Sub
        End If
        ' DOK, DOKS, EDEXBL, EDEXBL1 and MFS handle quoted, comma-separated files and all write
        ' bulk inserts into dokumenttyp; the remaining types handle "@$@"-separated files.
        If UCase(argumente.Typ) = "DOK" Then
            import_dokumentcoldindexwert()
            Exit Sub
        End If
        If UCase(argumente.Typ) = "DOKS" Then
            import_dokument()
            Exit Sub
        End If
        If UCase(argumente.Typ) = "EDEXBL" Then
            import_EDEXBL()
            Exit Sub
        End If

        If UCase(argumente.Typ) = "EDEXBL1" Then
            import_EDEXBL1()
            Exit Sub
        End If
        If UCase(argumente.Typ) = "MFS" Then
            import_mehrfachscan()
            Exit Sub
        End If

        If UCase(argumente.Typ) = "VV" Then
            VV_Verarbeitung()
            Exit Sub
        End If

        ' From here on the branches have no Exit Sub, so the remaining checks still run, but Typ
        ' can equal only one of the compared strings.
        If UCase(argumente.Typ) = "ZV" Then
            import_zv()
        End If
        If UCase(argumente.Typ) = "HOST" Then
            import_HOST()
        End If

        If UCase(argumente.Typ) = "HOSTMINI" Then
            import_HOST_mini()
        End If

        If UCase(argumente.Typ) = "HOST1" Then
            import_HOST1()
        End If

        If UCase(argumente.Typ) = "HOST2" Then
            import_HOST2()
        End If

        If UCase(argumente.Typ) = "HOST1MINI" Then
            import_HOST1_Mini()
        End If

        If UCase(argumente.Typ) = "BL" Then
            Import_BL()
        End If

        If UCase(argumente.Typ) = "BL1" Then
            Import_BL1()
        End If

        If UCase(argumente.Typ) = "EDOKA" Then
            Import_EDOKA()
        End If
    End Sub

    ''' <summary>
    ''' Concatenating with an empty string turns Nothing into "" before single quotes are doubled,
    ''' so the result can sit inside a single-quoted T-SQL literal; for example a'b becomes a''b.
    ''' </summary>
    Private Function sql_text(ByVal value As Object) As String
        Dim text As String = value & ""
        Return text.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Wraps a column name in square brackets and doubles any closing bracket inside it, so a]b
    ''' becomes [a]]b]. Names with spaces or brackets then stay valid identifiers in the generated
    ''' INSERT.
    ''' </summary>
    Private Function sql_name(ByVal name As String) As String
        Return "[" & name.Replace("]", "]]") & "]"
    End Function

    ''' <summary>
    ''' Converts an "@$@"-separated file into a tab-separated .out file and appends a bulk insert
    ''' for tmpbl1 that loads that .out file. Each line must have at least 17 fields because field
    ''' 16 is read; a shorter line throws IndexOutOfRangeException and ends the run.
    ''' </summary>
    Private Sub Import_BL()
        Dim count As Integer = 0
        Dim countin As Integer = 0
        Dim Trennzeichen As Char
        Dim s As String
        Dim strau As String = ""
        Trennzeichen = ControlChars.Tab
        Console.WriteLine("Start BL-Import")

        ' The input is read and the .out file is written in code page 1252. The append flag False
        ' means an earlier .out of the same name is replaced.
        Dim sr As New IO.StreamReader(argumente.inputfilename, System.Text.Encoding.GetEncoding(1252))
        Dim sw As New IO.StreamWriter(argumente.inputfilename & ".out", False, System.Text.Encoding.GetEncoding(1252)) With {.NewLine = vbCrLf}


        ' The per-type script file collects one statement per run, so repeated runs add further
        ' bulk insert lines instead of replacing earlier ones.
        If IO.File.Exists(params.TMPPath & "\" & argumente.Typ & "_Scriptfile.sql") = True Then
            FileOpen(1, params.TMPPath & "\" & argumente.Typ & "_Scriptfile.sql", OpenMode.Append)
        Else
            FileOpen(1, params.TMPPath & "\" & argumente.Typ & "_Scriptfile.sql", OpenMode.Output)
        End If
        ' The path is escaped with sql_text so a quote in it cannot end the T-SQL literal. The
        ' file-number WriteLine writes the string inside double quotes, so the script line appears
        ' quoted in the file.
        WriteLine(1, "bulk insert tmpbl1 from '" & sql_text(argumente.inputfilename) & ".out" & "' with (FIELDTERMINATOR = '\t',ROWTERMINATOR = '\n', codepage='850')")
        FileClose(1)


        While sr.EndOfStream = False
            s = sr.ReadLine()
            countin += 1
            ' Quotes are stripped from the whole line before splitting, so no field keeps
            ' quotation marks; the separator is made of symbols, so the text comparison mode in
            ' Split changes nothing here.
            s = s.Replace("""", "")
            Dim aarr() As String = Split(s, "@$@", -1, CompareMethod.Text)
            strau = ""
            ' Field 0 and fields 2 to 6 are dropped. The eleven kept fields each end with a tab,
            ' so every output line also ends with a trailing tab, matching the '\t' field
            ' terminator in the bulk insert.
            strau = strau & aarr(1) & Trennzeichen
            strau = strau & aarr(7) & Trennzeichen
            strau = strau & aarr(8) & Trennzeichen
            strau = strau & aarr(9) & Trennzeichen
            strau = strau & aarr(10) & Trennzeichen
            strau = strau & aarr(11) & Trennzeichen
            strau = strau & aarr(12) & Trennzeichen
            strau = strau & aarr(13) & Trennzeichen
            strau = strau & aarr(14) & Trennzeichen
            strau = strau & aarr(15) & Trennzeichen
            strau = strau & aarr(16) & Trennzeichen
            sw.WriteLine(strau)
            ' No line is skipped, so count always ends equal to countin.
            count += 1
        End While

        sw.Flush()
        sw.Close()
        sr.Close()

        Console.WriteLine("Anzahl Datensätze gelesen    :" & countin.ToString)
        Console.WriteLine("Anzahl Datensätze geschrieben:" & count.ToString)
        Console.WriteLine("BL Ende:" & Now())
        Console.WriteLine("")
        ' Waits for Enter before returning, so a run of this type stays open until a line is typed
        ' on the console.
        Console.ReadLine()
    End Sub

    ''' <summary>
    ''' Same flow as Import_BL, also loading into tmpbl1. It keeps fields 0 to 3, 5, 6 and 10 to 13,
    ''' so each line needs at least 14 fields.
    ''' </summary>
    Private Sub Import_BL1()
        Dim count As Integer = 0
        Dim countin As Integer = 0
        Dim Trennzeichen As Char
        Dim s As String
        Dim strau As String = ""
        Trennzeichen = ControlChars.Tab
        Console.WriteLine("Start BL1-Import")

        Dim sr As New IO.StreamReader(argumente.inputfilename, System.Text.Encoding.GetEncoding(1252))
        Dim sw As New IO.StreamWriter(argumente.inputfilename & ".out", False, System.Text.Encoding.GetEncoding(1252)) With {.NewLine = vbCrLf}


        If IO.File.Exists(params.TMPPath & "\" & argumente.Typ & "_Scriptfile.sql") = True Then
            FileOpen(1, params.TMPPath & "\" & argumente.Typ & "_Scriptfile.sql", OpenMode.Append)
        Else
            FileOpen(1, params.TMPPath & "\" & argumente.Typ & "_Scriptfile.sql", OpenMode.Output)
        End If
        WriteLine(1, "bulk insert tmpbl1 from '" & sql_text(argumente.inputfilename) & ".out" & "' with (FIELDTERMINATOR = '\t',ROWTERMINATOR = '\n', codepage='850')")
        FileClose(1)


        While sr.EndOfStream = False
            s = sr.ReadLine()
            countin += 1
            s = s.Replace("""", "")
            Dim aarr() As String = Split(s, "@$@", -1, CompareMethod.Text)
            strau = ""
            ' Ten tab-terminated columns are written per line, in the order listed here.
            strau = strau & aarr(0) & Trennzeichen
            strau = strau & aarr(1) & Trennzeichen
            strau = strau & aarr(2) & Trennzeichen
            strau = strau & aarr(3) & Trennzeichen
            strau = strau & aarr(5) & Trennzeichen
            strau = strau & aarr(6) & Trennzeichen
            strau = strau & aarr(10) & Trennzeichen
            strau = strau & aarr(11) & Trennzeichen
            strau = strau & aarr(12) & Trennzeichen
            strau = strau & aarr(13) & Trennzeichen
            sw.WriteLine(strau)
            count += 1
        End While

        sw.Flush()
        sw.Close()
        sr.Close()

        Console.WriteLine("Anzahl Datensätze gelesen    :" & countin.ToString)
        Console.WriteLine("Anzahl Datensätze geschrieben:" & count.ToString)
        Console.WriteLine("BL1 Ende:" & Now())
        Console.WriteLine("")
        Console.ReadLine()
    End Sub

    ''' <summary>
    ''' Same flow as Import_BL, again into tmpbl1. It keeps 15 fields between 0 and 18, skipping 8,
    ''' 11, 16 and 17, so a line needs at least 19 fields.
    ''' </summary>
    Private Sub Import_EDOKA()
        Dim count As Integer = 0
        Dim countin As Integer = 0
        Dim Trennzeichen As Char
        Dim s As String
        Dim strau As String = ""
        Trennzeichen = ControlChars.Tab
        Console.WriteLine("Start EDOKA-Partner-Import")

        Dim sr As New IO.StreamReader(argumente.inputfilename, System.Text.Encoding.GetEncoding(1252))
        Dim sw As New IO.StreamWriter(argumente.inputfilename & ".out", False, System.Text.Encoding.GetEncoding(1252)) With {.NewLine = vbCrLf}


        If IO.File.Exists(params.TMPPath & "\" & argumente.Typ & "_Scriptfile.sql") = True Then
            FileOpen(1, params.TMPPath & "\" & argumente.Typ & "_Scriptfile.sql", OpenMode.Append)
        Else
            FileOpen(1, params.TMPPath & "\" & argumente.Typ & "_Scriptfile.sql", OpenMode.Output)
        End If
        WriteLine(1, "bulk insert tmpbl1 from '" & sql_text(argumente.inputfilename) & ".out" & "' with (FIELDTERMINATOR = '\t',ROWTERMINATOR = '\n', codepage='850')")
        FileClose(1)


        While sr.EndOfStream = False
            s = sr.ReadLine()
            countin += 1
            s = s.Replace("""", "")
            Dim aarr() As String = Split(s, "@$@", -1, CompareMethod.Text)
            strau = ""
            strau = strau & aarr(0) & Trennzeichen
            strau = strau & aarr(1) & Trennzeichen
            strau = strau & aarr(2) & Trennzeichen
            strau = strau & aarr(3) & Trennzeichen
            strau = strau & aarr(4) & Trennzeichen
            strau = strau & aarr(5) & Trennzeichen
            strau = strau & aarr(6) & Trennzeichen
            strau = strau & aarr(7) & Trennzeichen
            strau = strau & aarr(9) & Trennzeichen
            strau = strau & aarr(10) & Trennzeichen
            strau = strau & aarr(12) & Trennzeichen
            strau = strau & aarr(13) & Trennzeichen
            strau = strau & aarr(14) & Trennzeichen
            strau = strau & aarr(15) & Trennzeichen
            strau = strau & aarr(18) & Trennzeichen
            sw.WriteLine(strau)
            count += 1
        End While

        sw.Flush()
        sw.Close()
        sr.Close()

        Console.WriteLine("Anzahl Datensätze gelesen    :" & countin.ToString)
        Console.WriteLine("Anzahl Datensätze geschrieben:" & count.ToString)
        Console.WriteLine("EDOKA-Partner Ende:" & Now())
        Console.WriteLine("")
        Console.ReadLine()
    End Sub

    ''' <summary>
    ''' Reshapes an "@$@" file into tab-separated rows for tmpzv. Every input field is written
    ''' trimmed and unquoted in its original order, after three fields have been reformatted and
    ''' field 13 possibly filled from the database. Three derived columns follow: the run time, a
    ''' booking date and a two-decimal value built from field 12. The connection opened here stays
    ''' open for the whole run for the lookups.
    ''' </summary>
    Private Sub import_zv()
        Dim Trennzeichen As Char
        Dim con As New SqlConnection(params.ConnectionStringEDOKA_ZV)
        con.Open()
        Dim sr As IO.StreamReader
        Dim sw As IO.StreamWriter
        Dim s As String
        Dim arr() As String

        Dim count As Integer = 0
        Dim countin As Integer = 0
        Console.WriteLine("Start ZV-Bearbeitung: " & Now())
        ' Unlike the other routines, reader and writer use their default encoding, and the bulk
        ' insert line below names no codepage.
        sr = New IO.StreamReader(argumente.inputfilename)
        sw = New IO.StreamWriter(argumente.inputfilename & ".out") With {.NewLine = vbCrLf}

        If IO.File.Exists(params.TMPPath & "\" & argumente.Typ & "_Scriptfile.sql") = True Then
            FileOpen(1, params.TMPPath & "\" & argumente.Typ & "_Scriptfile.sql", OpenMode.Append)
        Else
            FileOpen(1, params.TMPPath & "\" & argumente.Typ & "_Scriptfile.sql", OpenMode.Output)
        End If
        WriteLine(1, "bulk insert tmpzv from '" & sql_text(argumente.inputfilename) & ".out" & "' with (FIELDTERMINATOR = '\t',ROWTERMINATOR = '\n')")
        FileClose(1)

        Trennzeichen = ControlChars.Tab

        While sr.EndOfStream = False

            s = sr.ReadLine()

            countin += 1
            s = s.Replace("""", "")
            arr = Split(s, "@$@", -1, CompareMethod.Text)

            'result_file_timestamp
            If arr(10) = "1969-12-31" Then
                ' The placeholder date is blanked, and the booking-date column further down then
                ' falls back to field 18.
                arr(10) = ""
            Else
                s = arr(10)
                ' A yyyy-MM-dd value is reordered by character position to dd.MM.yyyy. A value
                ' shorter than ten characters makes Substring throw and ends the run.
                arr(10) = s.Substring(8, 2) & "." & s.Substring(5, 2) & "." & s.Substring(0, 4)
            End If

            'trantyp/ordernumber
            If arr(12) = "0" Then arr(12) = "000"
            ' Left-pads to at least three characters, so "5" becomes "005". The split into a
            ' decimal value below then normally has at least one digit before the point.
            While Len(arr(12)) < 3
                arr(12) = "0" & arr(12)
            End While
            ' Trim runs after padding, so a value with surrounding spaces is padded by its
            ' untrimmed length.
            arr(12) = Trim(arr(12))


            'result_ad
            If arr(18) = "1969-12-31" Then
                arr(18) = ""
            Else
                s = arr(18)
                ' Same reordering to dd.MM.yyyy as for field 10, with the same placeholder blanked
                ' above.
                arr(18) = s.Substring(8, 2) & "." & s.Substring(5, 2) & "." & s.Substring(0, 4)
            End If
            s = arr(13)
            s = s.Replace("""", "")
            ' When field 13 is blank, the partner number is fetched using the number in field 15.
            ' A failed or zero lookup returns "", which leaves the field blank.
            If Trim(s) = "" Then
                Dim bs As String
                bs = arr(15)
                bs = bs.Replace("""", "")
                s = get_nrpar00_from_vv(bs, con)
                arr(13) = Trim(s)
            End If
            Dim ss As String = ""

            ' The quote wrapping is undone by the Replace that follows. Each field therefore ends
            ' up as its trimmed value without quotes, followed by a tab, in input order.
            For Each i As String In arr
                s = i
                If Len(s) > 0 Then
                    If s.Substring(0, 1) <> """" Then s = """" & s & """"
                Else
                    s = """"""
                End If
                s = s.Replace("""", "")
                ss = ss & Trim(s) & Trennzeichen
            Next
            ' Now is written in the current culture's default date and time text.
            ss = ss & Now & Trennzeichen
            ' The result_ad date is used only when result_file_timestamp was the no-date value and
            ' so is empty. Otherwise result_file_timestamp is used, with a midnight time.
            If arr(10) = "" Then
                ss = ss & arr(18) & " 00:00:00" & Trennzeichen
            Else
                ss = ss & arr(10) & " 00:00:00" & Trennzeichen
            End If
            ' Field 12 becomes text with two decimal places: "12345" becomes "123.45", "005"
            ' becomes "0.05" and "000" becomes "0.00". The one- and two-character branches pad a
            ' short value so the last-two-characters split cannot run past the start.
            s = arr(12)
            s = Trim(s)
            If Len(s) = 1 Then s = "0" & s & "0"
            If Len(s) = 2 Then s = "0" & s
            s = s.Substring(0, Len(s) - 2) & "." & s.Substring(Len(s) - 2, 2)
            ' The decimal column ends with a tab like every other column.
            ss = ss & s & vbTab

            sw.WriteLine(ss)

            s = arr(0)
            s = s.Replace("""", "")
            ss = Trim(s)
            s = arr(17)
            s = s.Replace("""", "")
            ss = ss & Trim(s)
            s = arr(8)
            s = s.Replace("""", "")
            ss = ss & Trim(s)


            ss = ss & vbTab & arr(0) & vbTab & arr(17) & vbTab & arr(8)
            ss = ss.Replace("""", "")


            ' Every line read is counted, so count ends equal to countin.
            count += 1


        End While

        sw.Flush()
        sw.Close()
        sr.Close()

        Console.WriteLine("Anzahl Datensätze gelesen    :" & countin.ToString)
        Console.WriteLine("Anzahl Datensätze geschrieben:" & count.ToString)
        Console.WriteLine("ZV Ende:" & Now())
        Console.WriteLine("")
        ' The lookup connection is closed only after the whole file has been processed.
        con.Close()
    End Sub

    ''' <summary>
    ''' Calls dbo.sp_get_nrpar00 with the given number and reads its integer output. A value of 0,
    ''' or any error, yields "". Any other value is left-padded to nine digits, so 12345 becomes
    ''' "000012345".
    ''' </summary>
    Private Function get_nrpar00_from_vv(ByVal vvnr As String, ByVal con As SqlConnection) As String
        Dim nrpar00 As String = ""
        Dim cmd As New SqlCommand
        cmd.CommandText = "dbo.sp_get_nrpar00"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add(New SqlParameter("@nevvg00", SqlDbType.VarChar, 17, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, vvnr))
        cmd.Parameters.Add(New SqlParameter("@nrpar00", SqlDbType.Int, 4, ParameterDirection.Output, True, 10, 0, "", DataRowVersion.Proposed, 0))
        cmd.Connection = con
        Try
            cmd.ExecuteNonQuery()
            ' If the procedure leaves the output as DBNull, the conversion to String throws and
            ' the Catch returns "".
            nrpar00 = cmd.Parameters("@nrpar00").Value
            nrpar00 = Trim(nrpar00)
            If nrpar00 = "0" Then
                Return ""
            Else
                While Len(nrpar00) < 9
                    nrpar00 = "0" & nrpar00
                End While
                Return nrpar00
            End If
        Catch ex As Exception
            Return ""
        Finally
            ' The command is disposed on every path, but the connection belongs to the caller and
            ' stays open.
            cmd.Dispose()
        End Try
    End Function

    Private Sub insert_data(ByRef dt As DataTable, ByRef con As SqlConnection)
        Dim cmd As New SqlCommand("", con)
        cmd.CommandType = CommandType.Text
        Dim strSQL As String = ""
        For Each r As DataRow In dt.Rows
            ' The same command object is reused for every row, so the previous row's parameters
            ' must be cleared first.
            cmd.Parameters.Clear()
            Dim pnr As Integer = 0
            strSQL = "Insert " & dt.TableName & "("
            For Each c As DataColumn In dt.Columns
                strSQL = strSQL & sql_name(c.ColumnName) & ","
            Next
            ' Left drops the trailing comma after the last column name; the value list is trimmed
            ' the same way below.
            strSQL = Left(strSQL, Len(strSQL) - 1)
            strSQL = strSQL & ") values("
            For Each c As DataColumn In dt.Columns
                pnr += 1
                strSQL = strSQL & "@p" & pnr.ToString & ","
                If c.DataType.ToString = "System.String" Or c.DataType.ToString = "System.DateTime" Then
                    cmd.Parameters.AddWithValue("@p" & pnr.ToString, CStr(r(c.ColumnName) & ""))
                Else
                    cmd.Parameters.AddWithValue("@p" & pnr.ToString, r(c.ColumnName))
                End If
            Next
            strSQL = Left(strSQL, Len(strSQL) - 1)
            strSQL = strSQL & ")"
            cmd.CommandText = strSQL
            cmd.ExecuteNonQuery()
        Next
    End Sub

    ''' <summary>
    ''' Inserts each row of aDataTable into the server table of the same name, using the INSERT that
    ''' SqlCommandBuilder derives from a SELECT TOP 1 * on that table. Parameters follow the
    ''' server's column order but take their values from the row by column name, so aDataTable needs
    ''' a column for every server column. aDataTable must also belong to a DataSet, because Fill
    ''' targets aDataTable.DataSet. Each insert increments counter.
    ''' </summary>
    Private Sub ImportTableToSQL(ByRef aDataTable As DataTable, ByRef aConnection As SqlConnection)
        Dim command As SqlCommand = New SqlCommand("Select Top 1 * From " & aDataTable.TableName, aConnection)
        Dim adapter As New SqlDataAdapter(command)
        Dim ds As DataSet = New DataSet
        ' Fill the local dataset with the select statement. We need this locally to compare datatypes
        adapter.Fill(ds, "Data")
        ' Update datatable of new data
        adapter.FillSchema(aDataTable, SchemaType.Source)
        ' FillSchema has already applied the server table's schema to aDataTable before this fill
        ' into its DataSet.
        adapter.Fill(aDataTable.DataSet, aDataTable.TableName)
        ' Create a CommandBuilder with the local dataadapter copy
        Dim cb As New SqlCommandBuilder(adapter)
        ' Don't set the mode to all values but only the defined
        cb.SetAllValues = False
        Dim cmd As SqlCommand
        Dim colcount As Integer
        For Each row As DataRow In aDataTable.Rows


            ' A new command is built for each row from the builder's insert text; only the text is
            ' reused, and the parameters are bound fresh each time.
            cmd = New SqlCommand(cb.GetInsertCommand().CommandText, aConnection)
            cmd.Parameters.Clear()
            colcount = 0
            ' We use a simple counter here, the objects in the Parameter array have Ordinal Numbers starting at 0 but named @P1 ...
            ' so the adding of the ordinal keys does not work here
            For Each col As DataColumn In ds.Tables(0).Columns
                colcount += 1
                cmd.Parameters.AddWithValue("@P" & colcount, row(col.ColumnName))
            Next
            cmd.ExecuteNonQuery()
            counter += 1
        Next
    End Sub
    ''' <summary>
    ''' Loads the XML file into a DataSet and imports its fourth table (index 3) into dbo.vv, so the
    ''' XML must yield at least four tables. The two added columns start empty and are filled for
    ''' each row by insert_vv_data with a new key and the fixed value 1.
    ''' </summary>
    Private Sub VV_Verarbeitung()

        Console.WriteLine("Start VV-Import:")

        Dim con As New SqlConnection
        con.ConnectionString = params.ConnectionStringEDOKA
        con.Open()
        Dim ds As New Data.DataSet
        ds.ReadXml(argumente.inputfilename)
        Console.WriteLine("Anzahl Datensätze gelesen:" & ds.Tables(3).Rows.Count)
        Console.WriteLine("Start Import:")
        ds.Tables(3).Columns.Add("NRVVG00")
        ds.Tables(3).Columns.Add("NRSPR00")
        insert_vv_data(ds.Tables(3), con, "dbo.vv")
        Console.WriteLine("Anzahl Datensätze importiert:" & VVCounter.ToString)
        con.Close()
    End Sub

    ''' <summary>
    ''' Works like insert_data but writes to the given table name and leaves any column named
    ''' resultcontent_id (in any case) out of both lists. It also sets or rewrites three columns
    ''' before binding them. Each row is committed by its own ExecuteNonQuery, so the next key
    ''' lookup on a separate connection sees the previous row. VVCounter counts the executed
    ''' inserts.
    ''' </summary>
    Private Sub insert_vv_data(ByRef dt As DataTable, ByRef con As SqlConnection, ByVal tablename As String)
        Dim cmd As New SqlCommand("", con)
        cmd.CommandType = CommandType.Text
        Dim strSQL As String = ""
        For Each r As DataRow In dt.Rows
            cmd.Parameters.Clear()
            Dim pnr As Integer = 0
            strSQL = "Insert " & tablename & "("
            For Each c As DataColumn In dt.Columns
                If LCase(c.ColumnName) <> "resultcontent_id" Then
                    strSQL = strSQL & sql_name(c.ColumnName) & ","
                End If
            Next
            strSQL = Left(strSQL, Len(strSQL) - 1)
            strSQL = strSQL & ") values("
            ' Values are set on the row in the same loop pass that binds the column, and before
            ' the binding, so the parameter carries the new value.
            For Each c As DataColumn In dt.Columns
                If UCase(c.ColumnName) = "NRSPR00" Then
                    r.Item(c.ColumnName) = 1
                End If
                If UCase(c.ColumnName) = "NRVVG00" Then
                    ' Each row gets the highest existing NRVVG00 plus 1. Because the previous row
                    ' is already inserted, consecutive rows get consecutive keys; if the lookup
                    ' fails or vv is empty, the key is 0.
                    r.Item(c.ColumnName) = hlp_GetNewKey_vv()
                End If
                If UCase(c.ColumnName) = "NRPAR00" Then
                    Dim nrTemp As String
                    nrTemp = r.Item("nrpar00")
                    ' A nine-character partner number keeps its first four and last four
                    ' characters and drops the middle one: "123456789" becomes "12346789". Other
                    ' lengths pass unchanged.
                    If Len(nrTemp) = 9 Then
                        nrTemp = Left(nrTemp, 4) & Right(nrTemp, 4)
                        r.Item("nrpar00") = nrTemp
                    End If
                End If
                If LCase(c.ColumnName) <> "resultcontent_id" Then
                    pnr += 1
                    strSQL = strSQL & "@p" & pnr.ToString & ","
                    If c.DataType.ToString = "System.String" Or c.DataType.ToString = "System.DateTime" Then
                        cmd.Parameters.AddWithValue("@p" & pnr.ToString, CStr(r(c.ColumnName) & ""))
                    Else
                        cmd.Parameters.AddWithValue("@p" & pnr.ToString, r(c.ColumnName))
                    End If
                End If
            Next
            strSQL = Left(strSQL, Len(strSQL) - 1)
            strSQL = strSQL & ")"
            cmd.CommandText = strSQL
            cmd.ExecuteNonQuery()
            VVCounter += 1
        Next
    End Sub
    ''' <summary>
    ''' Returns the largest NRVVG00 in vv plus 1, read through its own connection. An empty table
    ''' gives no row, so reading row 0 throws and the result is 0, as it is for any other error.
    ''' </summary>
    Private Function hlp_GetNewKey_vv() As Integer
        Dim result As Integer = 0
        Dim strSQL As String = "SELECT TOP 1 NRVVG00 + 1 AS NewRow FROM vv Order By NRVVG00 DESC"
        Dim m As New SqlConnection
        Dim da As New SqlClient.SqlDataAdapter(strSQL, m)
        Dim ds As New DataSet

        Try
            ' The connection string is set after the adapter was built; the adapter holds this
            ' same connection object, so Fill uses the string set here.
            m.ConnectionString = params.ConnectionStringEDOKA
            m.Open()
            da.Fill(ds)
            result = ds.Tables(0).Rows(0).Item(0)
        Catch ex As Exception
            result = 0
        Finally
            ds = Nothing
            da = Nothing
            m.Close()
            m = Nothing
        End Try
        Return result
    End Function
    ''' <summary>
    ''' Writes four columns per line for tmphost: field 1, field 7 as yyyyMMdd, field 9 and field 1
    ''' again. Lines need at least 18 fields, because field 17 is also read later in the loop.
    ''' </summary>
    Private Sub import_HOST_mini()
        Dim Trennzeichen As Char
        Dim sr As IO.StreamReader
        Dim sw As IO.StreamWriter
        Dim s As String
        Dim arr() As String

        Dim count As Integer = 0
        Dim countin As Integer = 0
        Console.WriteLine("Start HOST-Bearbeitung: " & Now())




        sr = New IO.StreamReader(argumente.inputfilename, System.Text.Encoding.GetEncoding(1252))
        sw = New IO.StreamWriter(argumente.inputfilename & ".out", False, System.Text.Encoding.GetEncoding(1252)) With {.NewLine = vbCrLf}

        If IO.File.Exists(params.TMPPath & "\" & argumente.Typ & "_Scriptfile.sql") = True Then
            FileOpen(1, params.TMPPath & "\" & argumente.Typ & "_Scriptfile.sql", OpenMode.Append)
        Else
            FileOpen(1, params.TMPPath & "\" & argumente.Typ & "_Scriptfile.sql", OpenMode.Output)
        End If
        WriteLine(1, "bulk insert tmphost from '" & sql_text(argumente.inputfilename) & ".out" & "' with (FIELDTERMINATOR = '\t',ROWTERMINATOR = '\n', codepage='850')")
        FileClose(1)


        Dim ss As String = ""

        Trennzeichen = ControlChars.Tab


        While sr.EndOfStream = False
            s = sr.ReadLine()
            countin += 1
            s = s.Replace("""", "")

            arr = Split(s, "@$@", -1, CompareMethod.Text)
            ss = ""

            ss = ss & arr(1) & Trennzeichen
            ' format_date turns yyyy-MM-dd into yyyyMMdd and passes blank or too-short values
            ' through unchanged.
            ss = ss & format_date(arr(7)) & Trennzeichen
            ss = ss & arr(9) & Trennzeichen
            ss = ss & arr(1) & Trennzeichen
            sw.WriteLine(ss)

            s = arr(0).Replace("""", "")
            ss = s
            s = arr(17).Replace("""", "")
            ss = ss & s
            s = arr(8).Replace("""", "")
            ss = ss & s
            ss = ss & vbTab & arr(0) & vbTab & arr(17) & vbTab & arr(8)
            ss = ss.Replace("""", "")

            count += 1

        End While

        sw.Flush()
        sw.Close()
        sr.Close()

        Console.WriteLine("Anzahl Datensätze gelesen    :" & countin.ToString)
        Console.WriteLine("Anzahl Datensätze geschrieben:" & count.ToString)
        Console.WriteLine("HOST Ende:" & Now())
        Console.WriteLine("")
    End Sub
    ''' <summary>
    ''' Writes 31 tab-terminated columns per line for tmphost. They are fields 1 to 6, two dates as
    ''' yyyyMMdd, field 19 split into two columns, further fields and reformatted dates, the load
    ''' time, copies of fields 1 and 2, and eight empty columns. A line needs at least 21 fields
    ''' because field 20 is read.
    ''' </summary>
    Private Sub import_HOST()
        Dim Trennzeichen As Char
        Dim sr As IO.StreamReader
        Dim sw As IO.StreamWriter
        Dim s As String
        Dim arr() As String

        Dim count As Integer = 0
        Dim countin As Integer = 0
        Console.WriteLine("Start HOST-Bearbeitung: " & Now())




        sr = New IO.StreamReader(argumente.inputfilename, System.Text.Encoding.GetEncoding(1252))
        sw = New IO.StreamWriter(argumente.inputfilename & ".out", False, System.Text.Encoding.GetEncoding(1252)) With {.NewLine = vbCrLf}

        If IO.File.Exists(params.TMPPath & "\" & argumente.Typ & "_Scriptfile.sql") = True Then
            FileOpen(1, params.TMPPath & "\" & argumente.Typ & "_Scriptfile.sql", OpenMode.Append)
        Else
            FileOpen(1, params.TMPPath & "\" & argumente.Typ & "_Scriptfile.sql", OpenMode.Output)
        End If
        WriteLine(1, "bulk insert tmphost from '" & sql_text(argumente.inputfilename) & ".out" & "' with (FIELDTERMINATOR = '\t',ROWTERMINATOR = '\n', codepage='850')")
        FileClose(1)


        Dim ss As String = ""


        Trennzeichen = ControlChars.Tab

        While sr.EndOfStream = False

            s = sr.ReadLine()

            countin += 1
            s = s.Replace("""", "")
            arr = Split(s, "@$@", -1, CompareMethod.Text)
            ss = ""
            ss = ss & arr(1) & Trennzeichen
            ss = ss & arr(2) & Trennzeichen
            ss = ss & arr(3) & Trennzeichen
            ss = ss & arr(4) & Trennzeichen
            ss = ss & arr(5) & Trennzeichen
            ss = ss & arr(6) & Trennzeichen
            ss = ss & format_date(arr(7)) & Trennzeichen
            ss = ss & format_date(arr(8)) & Trennzeichen

            ' Field 19 holds two values separated by "¦". A blank field or a blank first part
            ' gives two empty columns, and a missing second part gives an empty second column
            ' through the Catch.
            If Trim(arr(19)) <> "" Then
                Dim sArray() As String = arr(19).Split("¦"c)
                If Trim(sArray(0)) = "" Then
                    ss = ss & "" & Trennzeichen
                    ss = ss & "" & Trennzeichen
                Else
                    ss = ss & Trim(sArray(0)) & Trennzeichen
                    Try
                        ss = ss & Trim(sArray(1)) & Trennzeichen
                    Catch
                        ss = ss & "" & Trennzeichen
                    End Try
                End If

            Else
                ss = ss & "" & Trennzeichen
                ss = ss & "" & Trennzeichen
            End If
            ss = ss & arr(9) & Trennzeichen
            ss = ss & arr(10) & Trennzeichen
            ss = ss & arr(11) & Trennzeichen
            ' Passing 1 keeps the archive timestamp's time as it is and only reorders it to
            ' dd.MM.yyyy HH:mm:ss; import_HOST1 passes 0 and gets two hours added.
            ss = ss & Format_Archiv_date(arr(12), 1) & Trennzeichen
            ss = ss & arr(13) & Trennzeichen
            ss = ss & arr(14) & Trennzeichen
            ss = ss & arr(15) & Trennzeichen
            ' format_date1 accepts ddMMyyyy, dd-MM-yyyy or yyyy-MM-dd and returns yyyyMMdd in each
            ' case.
            ss = ss & format_date1(arr(18)) & Trennzeichen
            ss = ss & arr(0) & Trennzeichen
            ss = ss & arr(20) & Trennzeichen
            ' The load time uses the fixed yyyy-MM-dd HH:mm:ss pattern rather than the default
            ' text of Now.
            ss = ss & Format(Now(), "yyyy-MM-dd HH:mm:ss") & Trennzeichen
            ss = ss & arr(1) & Trennzeichen
            ss = ss & arr(2) & Trennzeichen
            ' Eight empty columns follow, each tab-terminated, bringing the line to 31 columns.
            ss = ss & "" & Trennzeichen
            ss = ss & "" & Trennzeichen
            ss = ss & "" & Trennzeichen
            ss = ss & "" & Trennzeichen
            ss = ss & "" & Trennzeichen
            ss = ss & "" & Trennzeichen
            ss = ss & "" & Trennzeichen
            ss = ss & "" & Trennzeichen

            sw.WriteLine(ss)

            s = arr(0).Replace("""", "")
            ss = s
            s = arr(17).Replace("""", "")
            ss = ss & s
            s = arr(8).Replace("""", "")
            ss = ss & s
            ss = ss & vbTab & arr(0) & vbTab & arr(17) & vbTab & arr(8)
            ss = ss.Replace("""", "")

            count += 1

        End While

        sw.Flush()
        sw.Close()
        sr.Close()

        Console.WriteLine("Anzahl Datensätze gelesen    :" & countin.ToString)
        Console.WriteLine("Anzahl Datensätze geschrieben:" & count.ToString)
        Console.WriteLine("HOST Ende:" & Now())
        Console.WriteLine("")
    End Sub

    ''' <summary>
    ''' Trims the first 24 fields, so every line needs at least 24. It writes field 15, field 9 as
    ''' yyyyMMdd, field 1 and field 15 again as four columns for tmphost.
    ''' </summary>
    Private Sub import_HOST1_Mini()
        Dim Trennzeichen As Char
        Dim sr As IO.StreamReader
        Dim sw As IO.StreamWriter
        Dim s As String
        Dim arr() As String

        Dim count As Integer = 0
        Dim countin As Integer = 0
        Console.WriteLine("Start HOST-Bearbeitung: " & Now())




        sr = New IO.StreamReader(argumente.inputfilename, System.Text.Encoding.GetEncoding(1252))
        sw = New IO.StreamWriter(argumente.inputfilename & ".out", False, System.Text.Encoding.GetEncoding(1252)) With {.NewLine = vbCrLf}

        If IO.File.Exists(params.TMPPath & "\" & argumente.Typ & "_Scriptfile.sql") = True Then
            FileOpen(1, params.TMPPath & "\" & argumente.Typ & "_Scriptfile.sql", OpenMode.Append)
        Else
            FileOpen(1, params.TMPPath & "\" & argumente.Typ & "_Scriptfile.sql", OpenMode.Output)
        End If
        WriteLine(1, "bulk insert tmphost from '" & sql_text(argumente.inputfilename) & ".out" & "' with (FIELDTERMINATOR = '\t',ROWTERMINATOR = '\n', codepage='850')")
        FileClose(1)


        Dim ss As String = ""


        Trennzeichen = ControlChars.Tab

        While sr.EndOfStream = False

            s = sr.ReadLine()

            countin += 1
            s = s.Replace("""", "")
            arr = Split(s, "@$@", -1, CompareMethod.Text)
            ss = ""

            ' Only fields 0 to 23 are trimmed; any later field keeps its spaces.
            For i As Integer = 0 To 23
                arr(i) = Trim(arr(i))
            Next
            ss = ss & arr(15) & Trennzeichen
            ss = ss & format_date(arr(9)) & Trennzeichen
            ss = ss & arr(1) & Trennzeichen
            ss = ss & arr(15) & Trennzeichen

            sw.WriteLine(ss)


            count += 1

        End While

        sw.Flush()
        sw.Close()
        sr.Close()

        Console.WriteLine("Anzahl Datensätze gelesen    :" & countin.ToString)
        Console.WriteLine("Anzahl Datensätze geschrieben:" & count.ToString)
        Console.WriteLine("HOST Ende:" & Now())
        Console.WriteLine("")
    End Sub
    ''' <summary>
    ''' Builds 31 tab-terminated columns per line for tmphost from fields 0 to 24, so every line
    ''' needs at least 25 fields. Two columns come from the mapping tables loaded just before the
    ''' loop: a partner number looked up by field 17, and a document type derived from fields 22, 23
    ''' and 5.
    ''' </summary>
    Private Sub import_HOST1()
        Dim Trennzeichen As Char
        Dim sr As IO.StreamReader
        Dim sw As IO.StreamWriter
        Dim s As String
        Dim arr() As String

        Dim count As Integer = 0
        Dim countin As Integer = 0
        Console.WriteLine("Start HOST-Bearbeitung: " & Now())




        sr = New IO.StreamReader(argumente.inputfilename, System.Text.Encoding.GetEncoding(1252))
        sw = New IO.StreamWriter(argumente.inputfilename & ".out", False, System.Text.Encoding.GetEncoding(1252)) With {.NewLine = vbCrLf}

        If IO.File.Exists(params.TMPPath & "\" & argumente.Typ & "_Scriptfile.sql") = True Then
            FileOpen(1, params.TMPPath & "\" & argumente.Typ & "_Scriptfile.sql", OpenMode.Append)
        Else
            FileOpen(1, params.TMPPath & "\" & argumente.Typ & "_Scriptfile.sql", OpenMode.Output)
        End If
        WriteLine(1, "bulk insert tmphost from '" & sql_text(argumente.inputfilename) & ".out" & "' with (FIELDTERMINATOR = '\t',ROWTERMINATOR = '\n', codepage='850')")
        FileClose(1)


        Dim ss As String = ""


        Trennzeichen = ControlChars.Tab
        ' Both mapping tables are read once per run and kept in module fields for the lookups in
        ' the loop. A failed read throws out of this routine before any input line is processed.
        DokType = get_doktypemapping()
        PnrMapping = get_pnrmapping()
        While sr.EndOfStream = False

            s = sr.ReadLine()

            countin += 1
            s = s.Replace("""", "")
            arr = Split(s, "@$@", -1, CompareMethod.Text)
            ss = ""
            Dim nextzust As String
            For i As Integer = 0 To 23
                arr(i) = Trim(arr(i))
            Next
            ' Field 17 is looked up in PnrMapping after trimming; without a match the column gets
            ' "0".
            nextzust = Get_PartnerZusteller(arr(17))

            ss = ss & arr(15) & Trennzeichen
            ss = ss & arr(17) & Trennzeichen
            ss = ss & arr(16) & Trennzeichen
            ss = ss & arr(18) & Trennzeichen
            ss = ss & "" & Trennzeichen
            ss = ss & "" & Trennzeichen
            ss = ss & format_date(arr(7)) & Trennzeichen
            ss = ss & format_date(arr(9)) & Trennzeichen
            ss = ss & arr(13) & Trennzeichen
            ss = ss & "" & Trennzeichen
            ss = ss & arr(1) & Trennzeichen
            ss = ss & arr(0) & Trennzeichen
            ss = ss & arr(2) & Trennzeichen
            ' With 0 the archive timestamp is shifted by two hours, so 23:30:00 becomes 01:30:00
            ' with the date moved to the following day.
            ss = ss & Format_Archiv_date(arr(8), 0) & Trennzeichen
            ss = ss & arr(19) & Trennzeichen
            ss = ss & arr(20) & Trennzeichen
            ss = ss & arr(14) & Trennzeichen
            ss = ss & "" & Trennzeichen
            ' The document type comes from metatype (field 22), ordertype (field 23) and mailing
            ' product (field 5); without a mapping match it is FP9999.
            ss = ss & Set_Doktype(arr(22), arr(23), arr(5)) & Trennzeichen
            ss = ss & arr(24) & Trennzeichen
            ss = ss & Format(Now(), "yyyy-MM-dd HH:mm:ss") & Trennzeichen
            ss = ss & arr(15) & Trennzeichen
            ss = ss & nextzust & Trennzeichen
            ss = ss & arr(5) & Trennzeichen
            ss = ss & arr(6) & Trennzeichen
            ss = ss & arr(11) & Trennzeichen
            ss = ss & arr(22) & Trennzeichen
            ss = ss & arr(23) & Trennzeichen
            ss = ss & arr(4) & Trennzeichen
            ss = ss & arr(12) & Trennzeichen
            ss = ss & arr(21) & Trennzeichen
            sw.WriteLine(ss)


            count += 1

        End While


        sw.Flush()
        sw.Close()
        sr.Close()

        Console.WriteLine("Anzahl Datensätze gelesen    :" & countin.ToString)
        Console.WriteLine("Anzahl Datensätze geschrieben:" & count.ToString)
        Console.WriteLine("HOST Ende:" & Now())
        Console.WriteLine("")
    End Sub

    ''' <summary>
    ''' Writes SQL text instead of tab data. For each line with both field 13 and field 1 set, an
    ''' insert into tmp_valor goes to the .out file and to HOST2_insert_all.sql in the program
    ''' folder. An update of host_dokument_data for the same line goes to HOST2_update_all.sql.
    ''' Lines without both values are skipped and not counted, so count can be lower than countin.
    ''' </summary>
    Private Sub import_HOST2()
        Dim count As Integer = 0
        Dim countin As Integer = 0
        Dim Trennzeichen As Char
        Dim batchcounter As Integer = 0
        Dim sr As IO.StreamReader
        Dim sw, sw1, sw2 As IO.StreamWriter
        Dim s As String
        Dim arr() As String

        Dim absoluteurl As String

        absoluteurl = AppDomain.CurrentDomain.BaseDirectory
        Console.WriteLine("Start HOST-Bearbeitung: " & Now())
        sr = New IO.StreamReader(argumente.inputfilename, System.Text.Encoding.GetEncoding(1252))
        sw = New IO.StreamWriter(argumente.inputfilename & ".out", False, System.Text.Encoding.GetEncoding(1252)) With {.NewLine = vbCrLf}
        ' The two script files are opened in append mode and grow across runs, while the .out file
        ' is rewritten each time.
        sw1 = New IO.StreamWriter(absoluteurl & "\HOST2_insert_all.sql", True, System.Text.Encoding.GetEncoding(1252))
        sw2 = New IO.StreamWriter(absoluteurl & "\HOST2_update_all.sql", True, System.Text.Encoding.GetEncoding(1252))


        ' The per-type script file is opened and closed without writing, which only creates it
        ' when it is missing.
        If IO.File.Exists(params.TMPPath & "\" & argumente.Typ & "_Scriptfile.sql") = True Then
            FileOpen(1, params.TMPPath & "\" & argumente.Typ & "_Scriptfile.sql", OpenMode.Append)
        Else
            FileOpen(1, params.TMPPath & "\" & argumente.Typ & "_Scriptfile.sql", OpenMode.Output)
        End If

        FileClose(1)


        Dim ss As String = ""


        Trennzeichen = ControlChars.Tab
        DokType = get_doktypemapping()
        PnrMapping = get_pnrmapping()
        While sr.EndOfStream = False

            s = sr.ReadLine()

            countin += 1
            s = s.Replace("""", "")
            arr = Split(s, "@$@", -1, CompareMethod.Text)
            ss = ""

            For i As Integer = 0 To 23
                ' A line needs at least 25 fields: the trim covers fields 0 to 23, and field 24 is
                ' read as the load id.
                arr(i) = Trim(arr(i))
            Next


            If arr(13) <> "" And arr(1) <> "" Then
                ' Every value passes through sql_text, so quotes in the data are doubled inside
                ' the literals.
                ss = "insert tmp_valor (dokumentid, partnernr, transaktion, valorennr, loadid) values (" & "'" & sql_text(arr(1)) & "','" & sql_text(arr(15)) & "','" & sql_text(arr(12)) & "','" & sql_text(arr(13)) & "','" & sql_text(arr(24)) & "')"
                sw.WriteLine(ss)
                sw1.WriteLine(ss)

                ' The update matches on document id and load id, the same pair the insert writes
                ' into tmp_valor.
                ss = "Update host_dokument_data set valorennr='" & sql_text(arr(13)) & "' where dokumentid='" & sql_text(arr(1)) & "' and loadid='" & sql_text(arr(24)) & "'"
                sw2.WriteLine(ss)

                count += 1
                batchcounter += 1

                ' batchcounter counts from 1 and is reset after reaching 10000. A Go separator
                ' therefore follows the 10000th, 20000th and later statements in all three
                ' outputs.
                If batchcounter > 9999 Then
                    batchcounter = 0
                    ss = "Go"
                    sw.WriteLine(ss)
                    sw1.WriteLine(ss)
                    sw2.WriteLine(ss)

                End If
            End If


        End While
        ' A closing Go ends the last batch in the two script files; the .out file gets none.
        sw1.WriteLine("Go")
        sw2.WriteLine("Go")
        sw.Flush()
        sw.Close()
        sw1.Flush()
        sw1.Close()
        sw2.Flush()
        sw2.Close()
        sr.Close()

        Console.WriteLine("Anzahl Datensätze gelesen    :" & countin.ToString)
        Console.WriteLine("Anzahl Datensätze geschrieben:" & count.ToString)
        Console.WriteLine("HOST Ende:" & Now())
        Console.WriteLine("")
    End Sub
    ''' <summary>
    ''' Converts yyyy-MM-dd HH:mm:ss text to dd.MM.yyyy HH:mm:ss, adding two hours when addhours is
    ''' 0 (the default) and none for any other value. Parsing and rebuilding through DateTime
    ''' carries an added hour over into the day, month and year. Each part is zero-padded back to
    ''' two digits.
    ''' </summary>
    Private Function Format_Archiv_date(ByVal s As String, Optional ByVal addhours As Integer = 0) As String

        Try
            Dim timestamp As DateTime
            Dim year As String
            Dim month As String
            Dim day As String
            Dim hour As String
            Dim minute As String
            Dim second As String

            year = s.Substring(0, 4)
            month = s.Substring(5, 2)
            day = s.Substring(8, 2)
            hour = s.Substring(11, 2)
            minute = s.Substring(14, 2)
            second = s.Substring(17, 2)
            ' Characters 0, 5, 8, 11, 14 and 17 are read whatever the separators are, so the input
            ' must be laid out like yyyy-MM-dd HH:mm:ss. The rebuilt dd.MM.yyyy text is then
            ' parsed in that exact layout, whatever the current culture.
            s = day & "." & month & "." & year & " " & hour & ":" & minute & ":" & second
            timestamp = DateTime.ParseExact(s, "dd.MM.yyyy HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
            ' Only 0 triggers the shift: 22:15:00 becomes 00:15:00 of the next day, while 1
            ' returns the parsed time unchanged.
            If addhours = 0 Then timestamp = timestamp.AddHours(2)
            year = CStr(timestamp.Year)
            month = CStr(timestamp.Month)
            If Len(month) < 2 Then month = "0" & month
            day = CStr(timestamp.Day)
            If Len(day) < 2 Then day = "0" & day
            hour = CStr(timestamp.Hour)
            If Len(hour) < 2 Then hour = "0" & hour
            minute = CStr(timestamp.Minute)
            If Len(minute) < 2 Then minute = "0" & minute
            second = CStr(timestamp.Second)
            If Len(second) < 2 Then second = "0" & second
            s = day & "." & month & "." & year & " " & hour & ":" & minute & ":" & second

            Return s

        Catch
            ' If a Substring fails, the input comes back unchanged. If only parsing fails, s already
            ' holds the rearranged dd.MM.yyyy text, and that is what is returned.
            Return s
        End Try
    End Function


    ''' <summary>
    ''' Reorders yyyy-MM-dd to yyyyMMdd by character position without checking the separators. Blank
    ''' input comes back unchanged, and so does input shorter than ten characters, because Substring
    ''' throws and the Catch returns it.
    ''' </summary>
    Private Function format_date(ByVal s As String) As String
        Try
            If Trim(s) <> "" Then
                Return s.Substring(0, 4) & s.Substring(5, 2) & s.Substring(8, 2)
            End If
        Catch ex As Exception
            Return s
        End Try
        Return s
    End Function
    ''' <summary>
    ''' Chooses the layout by where the first hyphen is. No hyphen, or one at the very start, means
    ''' ddMMyyyy; position 2 means dd-MM-yyyy; position 4 means yyyy-MM-dd. All three produce
    ''' yyyyMMdd, and any other position, blank input or too-short input is returned unchanged.
    ''' </summary>
    Private Function format_date1(ByVal s As String) As String
        Try
            If Trim(s) <> "" Then
                If s.IndexOf("-") < 1 Then
                    Return s.Substring(4, 4) & s.Substring(2, 2) & s.Substring(0, 2)
                End If
                If s.IndexOf("-") = 2 Then
                    Return s.Substring(6, 4) & s.Substring(3, 2) & s.Substring(0, 2)
                End If
                If s.IndexOf("-") = 4 Then
                    Return s.Substring(0, 4) & s.Substring(5, 2) & s.Substring(8, 2)
                End If
            End If
        Catch ex As Exception
            Return s
        End Try
        Return s
    End Function

    ''' <summary>
    ''' First looks up DokType by mailing product. A blank metatype matches rows whose ordertype is
    ''' empty or null; otherwise it matches rows whose ordertype is 'defined'. The first match's
    ''' Doktype is taken, or FP9999 when there is none. A fixed list of combinations then overrides
    ''' that result; the checks run in order, so a later match wins, and the last two override by
    ''' mailing product alone.
    ''' </summary>
    Private Function Set_Doktype(ByVal metatype As String, ByVal ordertype As String, ByVal mailingproduct As String) As String


        Dim strDoktype As String = ""
        Dim row() As DataRow

        If Trim(metatype.ToString) = "" Then
            row = DokType.Select("mailingproduct='" & mailingproduct & "' and (ordertype='' or ordertype is null)")
            If row.Length < 1 Then
                strDoktype = "FP9999"
            Else
                strDoktype = row(0)("Doktype")
            End If
        Else
            row = DokType.Select("mailingproduct='" & mailingproduct & "' and ordertype='defined'")
            If row.Length < 1 Then
                strDoktype = "FP9999"
            Else
                strDoktype = row(0)("Doktype")
            End If
        End If
        If mailingproduct = "xfermon" And metatype = "xfermon" Then
            ' The length check comes first so that Substring(0, 5) cannot run past the end of a
            ' short ordertype.
            If ordertype.Length > 4 Then
                If ordertype.Substring(0, 5) = "TRANS" Then
                    strDoktype = "FP9991"
                End If
            End If
        End If
        If mailingproduct = "xfermon" And metatype = "xfermon" And ordertype = "CHQI" Then
            strDoktype = "FP9995"
        End If
        If mailingproduct = "xferfee" And metatype = "xferfee" And ordertype = "settl" Then
            strDoktype = "FP9989"
        End If
        If mailingproduct = "depfee" And metatype = "INTR" And ordertype = "MCLOSE" Then
            strDoktype = "FP9997"
        End If
        If mailingproduct = "depfee" And metatype = "INTR" And ordertype = "INTR" Then
            strDoktype = "FP9997"
        End If
        If mailingproduct = "depfee" And metatype = "INTR" And ordertype = "INTR_MIGR" Then
            strDoktype = "FP9997"
        End If
        If mailingproduct = "steuerausweis_fond" Then
            strDoktype = "FP9997"
        End If
        If mailingproduct = "zinsbestaet" Then
            strDoktype = "FP9997"
        End If
        Return strDoktype
    End Function
    ''' <summary>
    ''' Finds the first PnrMapping row whose adressid equals nr and returns its nrpar00 as text.
    ''' With no match the Integer 0 is returned and converted to the string "0".
    ''' </summary>
    Private Function Get_PartnerZusteller(ByVal nr As String) As String
        Dim row() As DataRow

        row = PnrMapping.Select("adressid = '" & nr & "'")
        If row.Length < 1 Then
            Return 0
        End If
        Return row(0)("nrpar00").ToString

    End Function
    ''' <summary>
    ''' Reads all of AVQ_DokType into a new DataTable; the adapter opens and closes the connection
    ''' itself during Fill. Any error is rethrown with the command text in the message and the
    ''' original exception as the inner one.
    ''' </summary>
    Private Function get_doktypemapping() As DataTable
        Dim dt As New DataTable
        Dim cmd As New SqlCommand
        Dim con As New SqlConnection(params.ConnectionStringColdabgleich)
        cmd.Connection = con
        Dim adapt As New SqlDataAdapter(cmd)
        Try

            cmd.CommandText = "Select * from AVQ_DokType"
            cmd.CommandType = System.Data.CommandType.Text
            cmd.Connection.ConnectionString = params.ConnectionStringColdabgleich
            adapt.Fill(dt)
            Return dt
        Catch ex As Exception

            Throw New Exception("clsApplikation::" & cmd.CommandText & "::Error occured." & ex.Message, ex)
        Finally
            cmd.Dispose()
            adapt.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Same as get_doktypemapping for AVQ_PnrMapping, which supplies the adressid and nrpar00
    ''' columns that Get_PartnerZusteller reads.
    ''' </summary>
    Private Function get_pnrmapping() As DataTable
        Dim dt As New DataTable
        Dim cmd As New SqlCommand
        Dim con As New SqlConnection(params.ConnectionStringColdabgleich)
        cmd.Connection = con
        Dim adapt As New SqlDataAdapter(cmd)
        Try
            cmd.CommandText = "Select * from AVQ_PnrMapping"
            cmd.CommandType = System.Data.CommandType.Text
            cmd.Connection.ConnectionString = params.ConnectionStringColdabgleich
            adapt.Fill(dt)
            Return dt
        Catch ex As Exception

            Throw New Exception("clsApplikation::" & cmd.CommandText & "::Error occured." & ex.Message, ex)
        Finally
            cmd.Dispose()
            adapt.Dispose()

        End Try

    End Function
    ''' <summary>
    ''' Handles lines whose fields are quoted and comma-separated, splitting on the three-character
    ''' sequence ",". Each line must have at least 11 fields, and eleven tab-terminated columns go
    ''' to the .out file for dokumenttyp.
    ''' </summary>
    Private Sub import_dokumentcoldindexwert()
        Dim count As Integer = 0
        Dim countin As Integer = 0
        Dim Trennzeichen As Char

        Dim s As String
        Dim arr() As String

        Console.WriteLine("Start Doktype-Bearbeitung: " & Now())


        Dim sr As New IO.StreamReader(argumente.inputfilename, System.Text.Encoding.GetEncoding(1252))
        Dim sw As New IO.StreamWriter(argumente.inputfilename & ".out", False, System.Text.Encoding.GetEncoding(1252)) With {.NewLine = vbCrLf}


        If IO.File.Exists(params.TMPPath & "\" & argumente.Typ & "_Scriptfile.sql") = True Then
            FileOpen(1, params.TMPPath & "\" & argumente.Typ & "_Scriptfile.sql", OpenMode.Append)
        Else
            FileOpen(1, params.TMPPath & "\" & argumente.Typ & "_Scriptfile.sql", OpenMode.Output)
        End If
        WriteLine(1, "bulk insert dokumenttyp from '" & sql_text(argumente.inputfilename) & ".out" & "' with (FIELDTERMINATOR = '\t',ROWTERMINATOR = '\n', codepage='850')")
        FileClose(1)


        Dim ss As String = ""


        Trennzeichen = ControlChars.Tab

        While sr.EndOfStream = False

            s = sr.ReadLine()

            countin += 1
            ' The split leaves the opening quote on the first field and the closing quote on the
            ' last, so only those two need a Replace. Quotes inside middle fields are kept, unlike
            ' in the "@$@" routines, which strip quotes from the whole line first.
            arr = Split(s, """,""", -1, CompareMethod.Text)
            ss = ""
            arr(0) = arr(0).Replace("""", "")
            ss = ss & arr(0) & Trennzeichen
            ss = ss & arr(1) & Trennzeichen
            ss = ss & arr(2) & Trennzeichen
            ss = ss & arr(3) & Trennzeichen
            ss = ss & arr(4) & Trennzeichen
            ss = ss & arr(5) & Trennzeichen
            ss = ss & arr(6) & Trennzeichen
            ss = ss & arr(7) & Trennzeichen
            ss = ss & arr(8) & Trennzeichen
            ss = ss & arr(9) & Trennzeichen
            arr(10) = arr(10).Replace("""", "")
            ss = ss & arr(10) & Trennzeichen

            sw.WriteLine(ss)

            count += 1

        End While

        sw.Flush()
        sw.Close()
        sr.Close()

        Console.WriteLine("Anzahl Datensätze gelesen    :" & countin.ToString)
        Console.WriteLine("Anzahl Datensätze geschrieben:" & count.ToString)
        Console.WriteLine("HOST Ende:" & Now())
        Console.WriteLine("")
    End Sub
    ''' <summary>
    ''' Same quoted-comma layout as import_dokumentcoldindexwert with eighteen fields written in
    ''' order, so each line needs at least 18; field 12 is turned into a bit value.
    ''' </summary>
    Private Sub import_EDEXBL()
        Dim count As Integer = 0
        Dim countin As Integer = 0
        Dim Trennzeichen As Char

        Dim s As String
        Dim arr() As String

        Console.WriteLine("Start Doktype-Bearbeitung: " & Now())


        Dim sr As New IO.StreamReader(argumente.inputfilename, System.Text.Encoding.GetEncoding(1252))
        Dim sw As New IO.StreamWriter(argumente.inputfilename & ".out", False, System.Text.Encoding.GetEncoding(1252)) With {.NewLine = vbCrLf}


        If IO.File.Exists(params.TMPPath & "\" & argumente.Typ & "_Scriptfile.sql") = True Then
            FileOpen(1, params.TMPPath & "\" & argumente.Typ & "_Scriptfile.sql", OpenMode.Append)
        Else
            FileOpen(1, params.TMPPath & "\" & argumente.Typ & "_Scriptfile.sql", OpenMode.Output)
        End If
        WriteLine(1, "bulk insert dokumenttyp from '" & sql_text(argumente.inputfilename) & ".out" & "' with (FIELDTERMINATOR = '\t',ROWTERMINATOR = '\n', codepage='850')")
        FileClose(1)


        Dim ss As String = ""


        Trennzeichen = ControlChars.Tab

        While sr.EndOfStream = False

            s = sr.ReadLine()

            countin += 1
            arr = Split(s, """,""", -1, CompareMethod.Text)
            ss = ""
            arr(0) = arr(0).Replace("""", "")
            ss = ss & arr(0) & Trennzeichen
            ss = ss & arr(1) & Trennzeichen
            ss = ss & arr(2) & Trennzeichen
            ss = ss & arr(3) & Trennzeichen
            ss = ss & arr(4) & Trennzeichen
            ss = ss & arr(5) & Trennzeichen
            ss = ss & arr(6) & Trennzeichen
            ss = ss & arr(7) & Trennzeichen
            ss = ss & arr(8) & Trennzeichen
            ss = ss & arr(9) & Trennzeichen
            ss = ss & arr(10) & Trennzeichen
            ss = ss & arr(11) & Trennzeichen
            ' Only the text True gives 1; anything else, including an empty field, gives 0.
            If arr(12) = "True" Then
                arr(12) = "1"
            Else
                arr(12) = "0"
            End If
            ss = ss & arr(12) & Trennzeichen
            ss = ss & arr(13) & Trennzeichen
            ss = ss & arr(14) & Trennzeichen
            ss = ss & arr(15) & Trennzeichen
            ss = ss & arr(16) & Trennzeichen
            arr(17) = arr(17).Replace("""", "")
            ss = ss & arr(17) & Trennzeichen
            sw.WriteLine(ss)

            count += 1

        End While

        sw.Flush()
        sw.Close()
        sr.Close()

        Console.WriteLine("Anzahl Datensätze gelesen    :" & countin.ToString)
        Console.WriteLine("Anzahl Datensätze geschrieben:" & count.ToString)
        Console.WriteLine("HOST Ende:" & Now())
        Console.WriteLine("")
    End Sub

    ''' <summary>
    ''' Same quoted-comma layout with thirty-two fields, so each line needs at least 32. They are
    ''' written unchanged apart from quote removal on the first and last field.
    ''' </summary>
    Private Sub import_EDEXBL1()
        Dim count As Integer = 0
        Dim countin As Integer = 0
        Dim Trennzeichen As Char

        Dim s As String
        Dim arr() As String

        Console.WriteLine("Start Doktype-Bearbeitung: " & Now())


        Dim sr As New IO.StreamReader(argumente.inputfilename, System.Text.Encoding.GetEncoding(1252))

        Dim sw As New IO.StreamWriter(argumente.inputfilename & ".out", False, System.Text.Encoding.GetEncoding(1252)) With {.NewLine = vbCrLf}


        If IO.File.Exists(params.TMPPath & "\" & argumente.Typ & "_Scriptfile.sql") = True Then
            FileOpen(1, params.TMPPath & "\" & argumente.Typ & "_Scriptfile.sql", OpenMode.Append)
        Else
            FileOpen(1, params.TMPPath & "\" & argumente.Typ & "_Scriptfile.sql", OpenMode.Output)
        End If
        WriteLine(1, "bulk insert dokumenttyp from '" & sql_text(argumente.inputfilename) & ".out" & "' with (FIELDTERMINATOR = '\t',ROWTERMINATOR = '\n', codepage='850')")
        FileClose(1)


        Dim ss As String = ""


        Trennzeichen = ControlChars.Tab

        While sr.EndOfStream = False

            s = sr.ReadLine()

            countin += 1
            arr = Split(s, """,""", -1, CompareMethod.Text)
            ss = ""
            arr(0) = arr(0).Replace("""", "")
            ss = ss & arr(0) & Trennzeichen
            ss = ss & arr(1) & Trennzeichen
            ss = ss & arr(2) & Trennzeichen
            ss = ss & arr(3) & Trennzeichen
            ss = ss & arr(4) & Trennzeichen
            ss = ss & arr(5) & Trennzeichen
            ss = ss & arr(6) & Trennzeichen
            ss = ss & arr(7) & Trennzeichen
            ss = ss & arr(8) & Trennzeichen
            ss = ss & arr(9) & Trennzeichen
            ss = ss & arr(10) & Trennzeichen
            ss = ss & arr(11) & Trennzeichen
            ss = ss & arr(12) & Trennzeichen
            ss = ss & arr(13) & Trennzeichen
            ss = ss & arr(14) & Trennzeichen
            ss = ss & arr(15) & Trennzeichen
            ss = ss & arr(16) & Trennzeichen
            ss = ss & arr(17) & Trennzeichen
            ss = ss & arr(18) & Trennzeichen
            ss = ss & arr(19) & Trennzeichen
            ss = ss & arr(20) & Trennzeichen
            ss = ss & arr(21) & Trennzeichen
            ss = ss & arr(22) & Trennzeichen
            ss = ss & arr(23) & Trennzeichen
            ss = ss & arr(24) & Trennzeichen
            ss = ss & arr(25) & Trennzeichen
            ss = ss & arr(26) & Trennzeichen
            ss = ss & arr(27) & Trennzeichen
            ss = ss & arr(28) & Trennzeichen
            ss = ss & arr(29) & Trennzeichen
            ss = ss & arr(30) & Trennzeichen
            arr(31) = arr(31).Replace("""", "")
            ss = ss & arr(31) & Trennzeichen
            sw.WriteLine(ss)

            count += 1

        End While

        sw.Flush()
        sw.Close()
        sr.Close()

        Console.WriteLine("Anzahl Datensätze gelesen    :" & countin.ToString)
        Console.WriteLine("Anzahl Datensätze geschrieben:" & count.ToString)
        Console.WriteLine("HOST Ende:" & Now())
        Console.WriteLine("")
    End Sub
    ''' <summary>
    ''' Same quoted-comma layout with twelve fields, so each line needs at least 12. Field 7 is
    ''' written as 1 for True and 0 otherwise.
    ''' </summary>
    Private Sub import_mehrfachscan()
        Dim count As Integer = 0
        Dim countin As Integer = 0
        Dim Trennzeichen As Char

        Dim s As String
        Dim arr() As String

        Console.WriteLine("Start Doktype-Bearbeitung: " & Now())


        Dim sr As New IO.StreamReader(argumente.inputfilename, System.Text.Encoding.GetEncoding(1252))
        Dim sw As New IO.StreamWriter(argumente.inputfilename & ".out", False, System.Text.Encoding.GetEncoding(1252)) With {.NewLine = vbCrLf}

        If IO.File.Exists(params.TMPPath & "\" & argumente.Typ & "_Scriptfile.sql") = True Then
            FileOpen(1, params.TMPPath & "\" & argumente.Typ & "_Scriptfile.sql", OpenMode.Append)
        Else
            FileOpen(1, params.TMPPath & "\" & argumente.Typ & "_Scriptfile.sql", OpenMode.Output)
        End If
        WriteLine(1, "bulk insert dokumenttyp from '" & sql_text(argumente.inputfilename) & ".out" & "' with (FIELDTERMINATOR = '\t',ROWTERMINATOR = '\n', codepage='850')")
        FileClose(1)


        Dim ss As String = ""


        Trennzeichen = ControlChars.Tab

        While sr.EndOfStream = False

            s = sr.ReadLine()

            countin += 1
            arr = Split(s, """,""", -1, CompareMethod.Text)
            ss = ""
            arr(0) = arr(0).Replace("""", "")
            ss = ss & arr(0) & Trennzeichen
            ss = ss & arr(1) & Trennzeichen
            ss = ss & arr(2) & Trennzeichen
            ss = ss & arr(3) & Trennzeichen
            ss = ss & arr(4) & Trennzeichen
            ss = ss & arr(5) & Trennzeichen
            ss = ss & arr(6) & Trennzeichen
            If arr(7) = "True" Then
                arr(7) = "1"
            Else
                arr(7) = "0"
            End If
            ss = ss & arr(7) & Trennzeichen
            ss = ss & arr(8) & Trennzeichen
            ss = ss & arr(9) & Trennzeichen
            ss = ss & arr(10) & Trennzeichen
            arr(11) = arr(11).Replace("""", "")
            ss = ss & arr(11) & Trennzeichen
            sw.WriteLine(ss)

            count += 1

        End While

        sw.Flush()
        sw.Close()
        sr.Close()

        Console.WriteLine("Anzahl Datensätze gelesen    :" & countin.ToString)
        Console.WriteLine("Anzahl Datensätze geschrieben:" & count.ToString)
        Console.WriteLine("HOST Ende:" & Now())
        Console.WriteLine("")
    End Sub
    ''' <summary>
    ''' Same quoted-comma layout with seven fields, so each line needs at least 7. Field 2 is
    ''' written as 1 for True and 0 otherwise.
    ''' </summary>
    Private Sub import_dokument()
        Dim count As Integer = 0
        Dim countin As Integer = 0
        Dim Trennzeichen As Char

        Dim s As String
        Dim arr() As String

        Console.WriteLine("Start Doktype-Bearbeitung: " & Now())


        Dim sr As New IO.StreamReader(argumente.inputfilename, System.Text.Encoding.GetEncoding(1252))
        Dim sw As New IO.StreamWriter(argumente.inputfilename & ".out", False, System.Text.Encoding.GetEncoding(1252)) With {.NewLine = vbCrLf}


        If IO.File.Exists(params.TMPPath & "\" & argumente.Typ & "_Scriptfile.sql") = True Then
            FileOpen(1, params.TMPPath & "\" & argumente.Typ & "_Scriptfile.sql", OpenMode.Append)
        Else
            FileOpen(1, params.TMPPath & "\" & argumente.Typ & "_Scriptfile.sql", OpenMode.Output)
        End If
        WriteLine(1, "bulk insert dokumenttyp from '" & sql_text(argumente.inputfilename) & ".out" & "' with (FIELDTERMINATOR = '\t',ROWTERMINATOR = '\n', codepage='850')")
        FileClose(1)


        Dim ss As String = ""


        Trennzeichen = ControlChars.Tab

        While sr.EndOfStream = False

            s = sr.ReadLine()

            countin += 1
            arr = Split(s, """,""", -1, CompareMethod.Text)
            ss = ""
            arr(0) = arr(0).Replace("""", "")
            ss = ss & arr(0) & Trennzeichen
            ss = ss & arr(1) & Trennzeichen
            If arr(2) = "True" Then
                arr(2) = "1"
            Else
                arr(2) = "0"
            End If
            ss = ss & arr(2) & Trennzeichen
            ss = ss & arr(3) & Trennzeichen
            ss = ss & arr(4) & Trennzeichen
            ss = ss & arr(5) & Trennzeichen
            arr(6) = arr(6).Replace("""", "")
            ss = ss & arr(6) & Trennzeichen
            sw.WriteLine(ss)

            count += 1

        End While

        sw.Flush()
        sw.Close()
        sr.Close()

        Console.WriteLine("Anzahl Datensätze gelesen    :" & countin.ToString)
        Console.WriteLine("Anzahl Datensätze geschrieben:" & count.ToString)
        Console.WriteLine("HOST Ende:" & Now())
        Console.WriteLine("")
    End Sub

End Module
End Namespace
