' Stand-in for Microsoft.Office.Interop.Excel (Excel itself can't be had here).
' Workbooks are real files read and written through NPOI (.xls as HSSF); sheets, cells, defined
' names, used range and save work on them. Run can't run VBA: it reports the macro and its
' arguments on standard output. Protect and AutoFit do nothing; Visible is only kept.
Namespace Microsoft.Office.Interop.Excel
    ''' <summary>
    ''' Imitates the Excel interop objects over one NPOI workbook read from disk. Each Worksheet,
    ''' Range and Window is a new wrapper built on every access, so anything a wrapper keeps for
    ''' itself, such as Visible, is lost with it, unlike Excel, where hiding a sheet or window
    ''' changes the workbook. Cells, sheet names and order, defined names and the active sheet live
    ''' in the NPOI workbook and reach the file through Save.
    ''' </summary>
    Public Enum XlFileFormat
        xlExcel5 = 39
    End Enum
    Public Enum XlSaveAsAccessMode
        xlNoChange = 1
    End Enum
    Public Enum XlSaveConflictResolution
        xlLocalSessionChanges = 2
    End Enum

    Public Class Application
        Public Property DisplayAlerts As Boolean
        Public Property Visible As Boolean
        Public ReadOnly Property Workbooks As New Workbooks()
        Public Function Run(Macro As Object, ParamArray Args() As Object) As Object
            Console.WriteLine("Run " & CStr(Macro) & "(" & String.Join(", ", Args) & ")")
            Return Nothing
        End Function
        ''' <summary>
        ''' Does nothing here, whereas Excel's Quit ends the application.
        ''' </summary>
        Public Sub Quit()
        End Sub
    End Class

    Public Class Workbooks
        Public Function Open(Filename As String, Optional UpdateLinks As Object = Nothing, Optional [ReadOnly] As Object = Nothing, Optional Format As Object = Nothing, Optional Password As Object = Nothing, Optional WriteResPassword As Object = Nothing, Optional IgnoreReadOnlyRecommended As Object = Nothing, Optional Origin As Object = Nothing, Optional Delimiter As Object = Nothing, Optional Editable As Object = Nothing, Optional Notify As Object = Nothing) As Workbook
            Return New Workbook(Filename, [ReadOnly] IsNot Nothing AndAlso CBool([ReadOnly]))
        End Function
    End Class

    Public Class Workbook
        Private ReadOnly book As IWorkbook
        Private path As String
        Public ReadOnly Property Worksheets As Sheets
        Public ReadOnly Property Names As Names
        Public ReadOnly Property [ReadOnly] As Boolean

        Friend Sub New(fn As String, ro As Boolean)
            path = fn
            Using fs As New FileStream(fn, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                book = WorkbookFactory.Create(fs)
            End Using
            Try
                Using New FileStream(fn, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite)
                End Using
                _ReadOnly = ro
            Catch ex As Exception When TypeOf ex Is UnauthorizedAccessException OrElse TypeOf ex Is IOException
                _ReadOnly = True
            End Try
            _Worksheets = New Sheets(book)
            _Names = New Names(book)
        End Sub
        Public ReadOnly Property Sheets As Sheets
            Get
                Return Worksheets
            End Get
        End Property
        Public ReadOnly Property ActiveSheet As Object
            Get
                Return New Worksheet(book.GetSheetAt(book.ActiveSheetIndex))
            End Get
        End Property
        ''' <summary>
        ''' A new Window is made on each call, so setting its Visible has no lasting effect, unlike
        ''' Excel, where it hides the workbook's window.
        ''' </summary>
        Public ReadOnly Property Windows(Index As Object) As Window
            Get
                Return New Window()
            End Get
        End Property
        Public Sub Protect(Optional Password As Object = Nothing, Optional [Structure] As Object = Nothing, Optional Windows As Object = Nothing)
        End Sub
        Public Sub Save()
            If [ReadOnly] Then Throw New IOException(path & " is read-only.")
            Using fs As New FileStream(path, FileMode.Create)
                book.Write(fs)
            End Using
        End Sub
        ''' <summary>
        ''' With SaveChanges left out nothing is saved here, while Excel asks the user whether to
        ''' save.
        ''' </summary>
        Public Sub Close(Optional SaveChanges As Object = Nothing)
            If SaveChanges IsNot Nothing AndAlso CBool(SaveChanges) Then Save()
        End Sub
        ''' <summary>
        ''' FileFormat and the passwords are ignored here, so the book is written in the format it
        ''' was read in, whereas Excel converts it to the given FileFormat.
        ''' </summary>
        Public Sub SaveAs(Optional Filename As Object = Nothing, Optional FileFormat As Object = Nothing, Optional Password As Object = Nothing, Optional WriteResPassword As Object = Nothing, Optional ReadOnlyRecommended As Object = Nothing, Optional CreateBackup As Object = Nothing, Optional AccessMode As XlSaveAsAccessMode = XlSaveAsAccessMode.xlNoChange, Optional ConflictResolution As Object = Nothing)
            If Filename IsNot Nothing Then path = CStr(Filename) : _ReadOnly = False
            Save()
        End Sub
    End Class

    Public Class Window
        Public Property Visible As Boolean = True
    End Class

    ''' <summary>The worksheets of a workbook, by name or 1-based position.</summary>
    Public Class Sheets
        Private ReadOnly book As IWorkbook
        Friend Sub New(wb As IWorkbook)
            book = wb
        End Sub
        Default Public ReadOnly Property Item(Index As Object) As Worksheet
            Get
                Dim sh As ISheet = If(TypeOf Index Is String, book.GetSheet(CStr(Index)), book.GetSheetAt(CInt(Index) - 1))
                If sh Is Nothing Then Throw New ArgumentException("No sheet " & CStr(Index) & ".")
                Return New Worksheet(sh)
            End Get
        End Property
        Public ReadOnly Property Count As Integer
            Get
                Return book.NumberOfSheets
            End Get
        End Property
        ''' <summary>
        ''' The new sheet is not made active here, unlike Excel, where an added sheet becomes the
        ''' active one.
        ''' </summary>
        Public Function Add(Optional Before As Object = Nothing, Optional After As Object = Nothing) As Worksheet
            Dim pos As Integer = book.ActiveSheetIndex
            If Before IsNot Nothing Then pos = book.GetSheetIndex(CType(Before, Worksheet).Sheet)
            If After IsNot Nothing Then pos = book.GetSheetIndex(CType(After, Worksheet).Sheet) + 1
            Dim sh As ISheet = book.CreateSheet()
            If pos < book.NumberOfSheets - 1 Then book.SetSheetOrder(sh.SheetName, pos)
            Return New Worksheet(sh)
        End Function
    End Class

    Public Class Worksheet
        Friend ReadOnly Sheet As ISheet
        Public Property Visible As Object = True
        Friend Sub New(sh As ISheet)
            Sheet = sh
        End Sub
        Public Property Name As String
            Get
                Return Sheet.SheetName
            End Get
            Set(value As String)
                Sheet.Workbook.SetSheetName(Sheet.Workbook.GetSheetIndex(Sheet), value)
            End Set
        End Property
        Public Sub Activate()
            Sheet.Workbook.SetActiveSheet(Sheet.Workbook.GetSheetIndex(Sheet))
        End Sub
        ''' <summary>A defined name, an address such as "A1" or "d:d", or the span of two ranges.</summary>
        Public Function Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range
            If TypeOf Cell1 Is Range Then
                Dim a As Range = Cell1, b As Range = If(Cell2, Cell1)
                Return New Range(Sheet, a.R1, a.C1, b.R2, b.C2)
            End If
            Dim n As IName = Sheet.Workbook.GetName(CStr(Cell1))
            Dim ref As New AreaReference(If(n Is Nothing, CStr(Cell1).ToUpper(), n.RefersToFormula), SpreadsheetVersion.EXCEL97)
            Dim sh As ISheet = If(n Is Nothing, Sheet, Sheet.Workbook.GetSheet(ref.FirstCell.SheetName))
            ' A whole column ("A:A") comes without rows.
            Return New Range(sh, Math.Max(ref.FirstCell.Row, 0), ref.FirstCell.Col,
                             If(ref.LastCell.Row < 0, SpreadsheetVersion.EXCEL97.LastRowIndex, ref.LastCell.Row), ref.LastCell.Col)
        End Function
        Public Function Cells(RowIndex As Object, ColumnIndex As Object) As Range
            Return New Range(Sheet, CInt(RowIndex) - 1, CInt(ColumnIndex) - 1, CInt(RowIndex) - 1, CInt(ColumnIndex) - 1)
        End Function
        Public Function Columns(Index As Object) As Range
            Return Range(Index)
        End Function
        ''' <summary>From the first to the last row and column that hold a value.</summary>
        Public ReadOnly Property UsedRange As Range
            Get
                Dim r1 As Integer = -1, r2 As Integer = 0, c1 As Integer = Integer.MaxValue, c2 As Integer = 0
                For Each row As IRow In Sheet
                    For Each cell As ICell In row
                        If cell.CellType <> CellType.Blank Then
                            If r1 < 0 Then r1 = row.RowNum
                            r2 = row.RowNum
                            c1 = Math.Min(c1, cell.ColumnIndex)
                            c2 = Math.Max(c2, cell.ColumnIndex)
                        End If
                    Next
                Next
                If r1 < 0 Then Return New Range(Sheet, 0, 0, 0, 0)
                Return New Range(Sheet, r1, c1, r2, c2)
            End Get
        End Property
    End Class

    ''' <summary>A rectangle of cells (0-based bounds inside). For Each runs over its cells row by row.</summary>
    Public Class Range
        Implements IEnumerable
        Friend ReadOnly Sheet As ISheet
        Friend ReadOnly R1, C1, R2, C2 As Integer
        Private ReadOnly asRows As Boolean

        Friend Sub New(sh As ISheet, r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer, Optional rows As Boolean = False)
            sheet = sh : Me.R1 = r1 : Me.C1 = c1 : Me.R2 = r2 : Me.C2 = c2 : asRows = rows
        End Sub

        ''' <summary>Cells, or rows when taken from Rows.</summary>
        Public ReadOnly Property Count As Integer
            Get
                Return (R2 - R1 + 1) * If(asRows, 1, C2 - C1 + 1)
            End Get
        End Property

        ''' <summary>One cell's value, or a 1-based array for more cells. Set: an array fills the cells
        ''' from the top left, anything else goes into every cell.</summary>
        Public Property Value As Object
            Get
                If R1 = R2 AndAlso C1 = C2 Then Return GetCell(R1, C1)
                Dim a As Array = Array.CreateInstance(GetType(Object), {R2 - R1 + 1, C2 - C1 + 1}, {1, 1})
                For r As Integer = R1 To R2
                    For c As Integer = C1 To C2
                        a.SetValue(GetCell(r, c), r - R1 + 1, c - C1 + 1)
                    Next
                Next
                Return a
            End Get
            Set(v As Object)
                ' Cells beyond the array's size are left as they were here, while Excel fills them
                ' with #N/A.
                Dim a As Array = TryCast(v, Array)
                For r As Integer = R1 To R2
                    For c As Integer = C1 To C2
                        If a Is Nothing Then
                            SetCell(r, c, v)
                        ElseIf r - R1 < a.GetLength(0) AndAlso c - C1 < a.GetLength(1) Then
                            SetCell(r, c, a.GetValue(a.GetLowerBound(0) + r - R1, a.GetLowerBound(1) + c - C1))
                        End If
                    Next
                Next
            End Set
        End Property

        ''' <summary>Row Index (1-based) of the range, or all its rows.</summary>
        Public Property Rows(Optional Index As Object = Nothing) As Object
            Get
                If Index Is Nothing Then Return New Range(sheet, R1, C1, R2, C2, True)
                Return New Range(sheet, R1 + CInt(Index) - 1, C1, R1 + CInt(Index) - 1, C2)
            End Get
            Set(v As Object)
                CType(Rows(Index), Range).Value = v
            End Set
        End Property

        Public ReadOnly Property EntireColumn As Range
            Get
                Return New Range(sheet, 0, C1, SpreadsheetVersion.EXCEL97.LastRowIndex, C2)
            End Get
        End Property

        Public Sub AutoFit()
        End Sub

        Public Sub ClearContents()
            For Each row As IRow In sheet
                If row.RowNum >= R1 AndAlso row.RowNum <= R2 Then
                    For c As Integer = C1 To C2
                        SetCell(row.RowNum, c, Nothing)
                    Next
                End If
            Next
        End Sub

        Public Iterator Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            For r As Integer = R1 To R2
                For c As Integer = C1 To C2
                    Yield New Range(sheet, r, c, r, c)
                Next
            Next
        End Function

        Private Function GetCell(r As Integer, c As Integer) As Object
            Dim cell As ICell = sheet.GetRow(r)?.GetCell(c)
            If cell Is Nothing Then Return Nothing
            Select Case If(cell.CellType = CellType.Formula, cell.CachedFormulaResultType, cell.CellType)
                Case CellType.String : Return cell.StringCellValue
                ' A date-formatted cell comes back as its Double serial here, while Excel gives a
                ' Date.
                Case CellType.Numeric : Return cell.NumericCellValue
                Case CellType.Boolean : Return cell.BooleanCellValue
            End Select
            Return Nothing
        End Function

        ''' <summary>Like Excel, a leading apostrophe only marks text and is not kept.</summary>
        Private Sub SetCell(r As Integer, c As Integer, v As Object)
            Dim row As IRow = If(sheet.GetRow(r), sheet.CreateRow(r))
            If v Is Nothing OrElse IsDBNull(v) OrElse v.Equals("") Then
                Dim cell As ICell = row.GetCell(c)
                If cell IsNot Nothing Then row.RemoveCell(cell)
                Return
            End If
            Dim target As ICell = If(row.GetCell(c), row.CreateCell(c))
            ' Numeric text such as "123" stays text here, and a Date is stored as its ToString
            ' text, while Excel turns both into numbers.
            If TypeOf v Is String Then
                target.SetCellValue(If(CStr(v).StartsWith("'"), CStr(v).Substring(1), CStr(v)))
            ElseIf TypeOf v Is Boolean Then
                target.SetCellValue(CBool(v))
            ElseIf IsNumeric(v) Then
                target.SetCellValue(CDbl(v))
            Else
                target.SetCellValue(v.ToString())
            End If
        End Sub
    End Class

    ''' <summary>The workbook's defined names; Add names a range (a name given again is moved).</summary>
    Public Class Names
        Implements IEnumerable
        Private ReadOnly book As IWorkbook
        Friend Sub New(wb As IWorkbook)
            book = wb
        End Sub
        Public Function Add(Name As String, RefersTo As Object) As Name
            ' Only a Range is accepted here; a formula string such as "=Sheet1!$A$1", which Excel
            ' also takes, fails this cast.
            Dim rng As Range = RefersTo
            Dim n As IName = If(book.GetName(Name), book.CreateName())
            n.NameName = Name
            n.RefersToFormula = Formula.SheetNameFormatter.Format(rng.Sheet.SheetName) & "!" &
                New CellReference(rng.R1, rng.C1, True, True).FormatAsString() & ":" & New CellReference(rng.R2, rng.C2, True, True).FormatAsString()
            Return New Name With {.Name = Name}
        End Function
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return book.GetAllNames().Select(Function(n) New Name With {.Name = n.NameName}).GetEnumerator()
        End Function
    End Class

    Public Class Name
        Public Property Name As String
    End Class
End Namespace
