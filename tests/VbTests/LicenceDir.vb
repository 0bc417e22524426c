Imports Loader
Imports NPOI.HSSF.UserModel
Imports NPOI.SS.UserModel

' A data folder of the test's own with its licence files, and settings.ini and Steuerung.xlam
' where the licence manager looks for them (findPath()).
Public MustInherit Class LicenceDir
    Implements IDisposable

    Protected ReadOnly dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "lic" & Guid.NewGuid().ToString("N"))
    Private ReadOnly placed As New List(Of String)
    Protected ReadOnly user As String = utils.readWusername()

    Public Sub New()
        IO.Directory.CreateDirectory(IO.Path.Combine(dir, "LicAdmin"))
    End Sub

    ''' <summary>Opens the main application; returns what the Excel stand-in printed.</summary>
    Protected Shared Function MainApplicationRun(ins As cls_insomanager) As String
        Dim out As New IO.StringWriter(), was As IO.TextWriter = Console.Out
        Console.SetOut(out)
        Try
            ins.open()
        Finally
            Console.SetOut(was)
        End Try
        Return out.ToString()
    End Function

    Protected Overridable Sub Finish()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Finish()
        placed.ForEach(AddressOf IO.File.Delete)
        IO.Directory.Delete(dir, True)
    End Sub

    ''' <summary>Puts settings.ini (DataDir = the test's folder unless given) and the shipped
    ''' Steuerung.xlam beside the running exe.</summary>
    Protected Sub InstallSettings(Optional dataDir As String = Nothing)
        Dim ini As String = IO.Path.Combine(utils.findPath(), "settings.ini")
        Dim xlam As String = IO.Path.Combine(utils.findPath(), "Steuerung.xlam")
        IO.File.WriteAllText(ini, "[Settings]" & vbCrLf & "DataDir = " & If(dataDir, dir) & vbCrLf & "CommonUser=None" & vbCrLf)
        IO.File.Copy(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Steuerung.xlam"), xlam, True)
        placed.AddRange({ini, xlam})
    End Sub

    ''' <summary>Writes a licence file: Kunde with its names over columns A to K (and encryption over
    ''' P when current), Lizenzen with WinUserName, FirstName, LastName (and Role when current) and
    ''' one row per user given as "name|first|last|role".</summary>
    Protected Function MakeFile(name As String, current As Boolean, ParamArray users() As String) As String
        Dim wb As New HSSFWorkbook()
        Dim kunde As ISheet = wb.CreateSheet("Kunde"), liz As ISheet = wb.CreateSheet("Lizenzen")
        Dim k() As String = "processID institution localIdentifier confirmationkey license verifykey verifydat email version apptype saleconfirmed".Split(" "c)
        For c As Integer = 0 To k.Length - 1
            AddName(wb, k(c), kunde, c)
        Next
        Dim u() As String = {"WinUserName", "FirstName", "LastName", "Role"}
        For c As Integer = 0 To If(current, 3, 2)
            AddName(wb, u(c), liz, c)
        Next
        If current Then AddName(wb, "encryption", kunde, 15)
        kunde.CreateRow(1).CreateCell(0).SetCellValue("P-1")
        For r As Integer = 0 To users.Length - 1
            Dim f() As String = users(r).Split("|"c), row As IRow = liz.CreateRow(r + 1)
            For c As Integer = 0 To If(current, 3, 2)
                If f(c) <> "" Then row.CreateCell(c).SetCellValue(f(c))
            Next
        Next
        Dim fn As String = IO.Path.Combine(dir, "LicAdmin", name)
        Using fs As New IO.FileStream(fn, IO.FileMode.Create)
            wb.Write(fs)
        End Using
        Return fn
    End Function

    Private Shared Sub AddName(wb As IWorkbook, name As String, sh As ISheet, col As Integer)
        Dim n As IName = wb.CreateName()
        Dim letter As String = ChrW(65 + col)
        n.NameName = name
        n.RefersToFormula = sh.SheetName & "!$" & letter & ":$" & letter
        sh.GetRow(0)?.CreateCell(col).SetCellValue(name)
        If sh.GetRow(0) Is Nothing Then sh.CreateRow(0).CreateCell(col).SetCellValue(name)
    End Sub

    Protected Shared Function Open(fn As String) As IWorkbook
        Using fs As New IO.FileStream(fn, IO.FileMode.Open, IO.FileAccess.Read)
            Return New HSSFWorkbook(fs)
        End Using
    End Function

End Class
