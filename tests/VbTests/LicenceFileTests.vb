' Runs cls_customerfile and utils against licence workbooks that each test copies from the shipped
' data folder or builds with MakeFile in its own temporary folder. Tests that write call
' saveCloseAndQuit and then reopen the file, with a new cls_customerfile or with Open, so they
' check what reached the disk rather than in-memory state. Tests that read settings call
' InstallSettings first, which points DataDir at the test's folder. Dispose removes the folder and
' the placed settings files after each test.
Imports Loader
Imports NPOI.SS.UserModel

' The licence file (lizenzdat.xls) through cls_customerfile and utils, on files the tests make.
Public Class LicenceFileTests
    Inherits LicenceDir

    <Fact>
    Public Sub CustomerIsWrittenAndReadBack()
        Dim fn As String = IO.Path.Combine(dir, "LicAdmin", "lizenzdat.xls")
        ' Starts from the shipped blank file rather than MakeFile, so setCustomer writes into the
        ' layout the application ships with.
        IO.File.Copy(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "LicAdmin", "lizenzdat.xls"), fn)
        Dim file As New cls_customerfile(fn)
        Dim c As New cls_customer With {.processID = "P-7", .institution = "Amt", .localIdentifier = "LID", .confirmationkey = "CK",
            .license = "5", .verifykey = "VK", .verifydat = "01.02.2024", .email = "a@b.ch", .version = "8", .apptype = "3", .saleconfirmed = ""}
        file.setCustomer(c)
        file.saveCloseAndQuit()

        ' A new instance reads the saved file, so the values come from disk and not from the
        ' writer's memory.
        Dim back As cls_customer = New cls_customerfile(fn).getCustomer()
        ' The empty saleconfirmed comes back as Nothing, so an empty cell reads as missing and not
        ' as "".
        Assert.Equal({"P-7", "Amt", "LID", "CK", "5", "VK", "01.02.2024", "a@b.ch", "8", "3", Nothing},
                     {back.processID, back.institution, back.localIdentifier, back.confirmationkey, back.license, back.verifykey,
                      back.verifydat, back.email, back.version, back.apptype, back.saleconfirmed})
        ' stringToEncode joins version, apptype, license, confirmationkey and localIdentifier with
        ' "|": 8, 3, 5, CK and LID give 8|3|5|CK|LID.
        Assert.Equal("8|3|5|CK|LID", back.stringToEncode)
    End Sub

    <Fact>
    Public Sub UsedLicencesAreCountedAndTheUserFound()
        ' The data rows are anna, a row with no name, bob, and then the current user with role
        ' Leitung, so the current user sits in data row 4.
        Dim file As New cls_customerfile(MakeFile("lizenzdat.xls", True, "anna|||", "|||", "bob|||", user & "|||Leitung"))
        ' Within the first three rows only anna and bob have names, which gives 2. Over all rows
        ' the empty one is skipped, which gives 3.
        Assert.Equal(2, file.countUsedLic(3))
        Assert.Equal(3, file.countUsedLic())
        ' The current user is in row 4, so a search limited to 3 rows misses them.
        Assert.False(file.searchUser(3))
        Assert.True(file.searchUser(4))
        Assert.True(file.searchUser())
    End Sub

    <Fact>
    Public Sub UsersOfAnOldFileAreAllLeitungAndTheCurrentUserIsAddedFirst()
        ' An old file has no Role column. getUsers gives every user the role Leitung.
        Dim file As New cls_customerfile(MakeFile("lizenzdat.xls", False, "anna|Anna|A", "bob|Bob|B"))
        Dim dt As DataTable = file.getUsers("2")
        ' The current user is not in the file but comes first. With a licence count of "2", only
        ' anna follows and bob is cut.
        Assert.Equal({user, "anna"}, dt.Rows.Cast(Of DataRow).Select(Function(r) r(0)))
        Assert.All(dt.Rows.Cast(Of DataRow), Sub(r) Assert.Equal("Leitung", r(3)))
        ' The caption of column 3 is the German "Rolle", while the workbook name of that column is
        ' "Role".
        Assert.Equal({"WinUserName", "Rolle"}, {dt.Columns(0).Caption, dt.Columns(3).Caption})
    End Sub

    <Fact>
    Public Sub UsersAreCutToTheLicencesKeepingTheCurrentUsersRow()
        Dim file As New cls_customerfile(MakeFile("lizenzdat.xls", True, "anna|Anna|A|Sekretariat", "bob|Bob|B|Assistenz", user & "|Ich|C|Leitung"))
        Dim dt As DataTable = file.getUsers("2")
        ' With two licences the current user, third in the file, moves to the front and bob
        ' follows. anna, the first row, is the one dropped.
        Assert.Equal({user, "bob"}, dt.Rows.Cast(Of DataRow).Select(Function(r) r(0)))
        Assert.Equal({"Ich", "C", "Leitung"}, {dt.Rows(0)(1), dt.Rows(0)(2), dt.Rows(0)(3)})
    End Sub

    <Fact>
    Public Sub UsersAreRefusedToAUserWhoIsNotLeitung()
        Dim file As New cls_customerfile(MakeFile("lizenzdat.xls", True, "anna|||Leitung", user & "|||Fallbearbeitung"))
        ' anna being Leitung and five licences don't help: the current user's own role
        ' Fallbearbeitung makes getUsers throw.
        Dim ex As Exception = Assert.Throws(Of Exception)(Function() file.getUsers("5"))
        Assert.Contains("Rolle Leitung", ex.Message)
    End Sub

    <Fact>
    Public Sub UsersOfATableAreWrittenBackWithTheirRoles()
        Dim fn As String = MakeFile("lizenzdat.xls", False, "anna|Anna|A", "bob|Bob|B")
        Dim file As New cls_customerfile(fn)
        ' Writing back what getUsers returned stores the added current user and the Leitung roles.
        Assert.True(file.setUsers(file.getUsers("5")))
        file.saveCloseAndQuit()

        file = New cls_customerfile(fn)
        ' After the save the old file has the Role name, so writing users brings an old file up to
        ' the current layout.
        Assert.True(file.nameExist("Role"))
        Dim dt As DataTable = file.getUsers("5")
        Assert.Equal({user, "anna", "bob"}, dt.Rows.Cast(Of DataRow).Select(Function(r) r(0)))
        Assert.Equal({"Anna", "A", "Leitung"}, {dt.Rows(1)(1), dt.Rows(1)(2), dt.Rows(1)(3)})
    End Sub

    <Fact>
    Public Sub UsersOfAGridAreWrittenBackSkippingRowsWithoutUserName()
        ' The file starts with four users. The grid below holds only three rows, so the extra
        ' stored rows must be cleared.
        Dim fn As String = MakeFile("lizenzdat.xls", True, "anna|||Leitung", "bob|||Leitung", "carl|||Leitung", user & "|||Leitung")
        Dim file As New cls_customerfile(fn)
        Using gv As New DataGridView()
            For Each h As String In {"Windows Benutzername", "Vorname", "Nachname", "Rolle"}
                gv.Columns.Add(h, h)
            Next
            gv.Rows.Add("anna", "Anna", "A", "Sekretariat")
            ' A row with an empty user name is dropped even though it has a first name and a role.
            gv.Rows.Add("", "Nobody", "", "Assistenz")
            gv.Rows.Add(user, "", "", "Leitung")
            Assert.True(file.setUsers(gv))
        End Using
        file.saveCloseAndQuit()

        Dim liz As ISheet = Open(fn).GetSheet("Lizenzen")
        ' Row 0 takes the grid's header text, and the data rows follow with no gap where the
        ' nameless row was.
        Assert.Equal({"Windows Benutzername", "anna", user}, {0, 1, 2}.Select(Function(r) liz.GetRow(r).GetCell(0).StringCellValue))
        Assert.Equal("Sekretariat", liz.GetRow(1).GetCell(3).StringCellValue)
        ' Row 3 held carl before the save and now has no user cell, so rows past the written ones
        ' are cleared.
        Assert.True(liz.GetRow(3) Is Nothing OrElse liz.GetRow(3).GetCell(0) Is Nothing)
    End Sub

    <Fact>
    Public Sub OldCustomerFileIsMigrated()
        InstallSettings()
        Dim old As String = MakeFile("kundendat.xls", False, "anna|Anna|A", "bob|Bob|B")
        ' An old-format kundendat.xls is rewritten as lizenzdat.xls in the same folder, and the
        ' old file is removed.
        Assert.True(utils.migrateCustomerfile(old))

        Assert.False(IO.File.Exists(old))
        Dim fn As String = IO.Path.Combine(dir, "LicAdmin", "lizenzdat.xls")
        Dim wb As IWorkbook = Open(fn)
        ' The migrated workbook gains an Urlaubsvertretung sheet as its last sheet, along with the
        ' names checked below.
        Assert.Equal("Urlaubsvertretung", wb.GetSheetAt(wb.NumberOfSheets - 1).SheetName)
        For Each n As String In {"Mitarbeiter", "Vertretung", "Vertretung_von", "Vertretung_bis", "Role", "encryption"}
            Assert.NotNull(wb.GetName(n))
        Next
        Dim liz As ISheet = wb.GetSheet("Lizenzen")
        ' The new Role column gets the header Rolle, and each old user gets Leitung.
        Assert.Equal({"Rolle", "Leitung", "Leitung"}, {0, 1, 2}.Select(Function(r) liz.GetRow(r).GetCell(3).StringCellValue))
        Dim c As cls_customer = New cls_customerfile(fn).getCustomer()
        ' The processID comes from MakeFile's Kunde row, and encryption reads "on" after
        ' migration.
        Assert.Equal({"P-1", "on"}, {c.processID, c.encryption})
    End Sub

    <Fact>
    Public Sub DataDirAndCommonUserAreReadFromSettings()
        InstallSettings()
        ' Both values come from the settings.ini that InstallSettings wrote: DataDir is the test's
        ' folder and CommonUser is None.
        Assert.Equal(dir, utils.readDataDir())
        Assert.Equal("None", utils.settingsUsername())
    End Sub

    <Fact>
    Public Sub MainApplicationIsStartedWithTheUsersData()
        InstallSettings()
        Dim ins As New cls_insomanager(New cls_customer With {.apptype = "3", .license = "5", .version = "8", .encryption = "on"})
        ins.setUser(New cls_user(user) With {.firstname = "Ich", .lastname = "C", .role = "Leitung"})
        ' The printed call lists the data folder, the Windows user, first name, last name, role,
        ' apptype, license, version and encryption, in that order.
        Assert.Contains("Run organizeStartup(" & dir & ", " & user & ", Ich, C, Leitung, 3, 5, 8, on)", MainApplicationRun(ins))
    End Sub

    <Fact>
    Public Sub CsvLinesHoldOneFieldPerColumn()
        Dim dt As New DataTable()
        dt.Columns.Add("a")
        dt.Columns.Add("b")
        dt.Rows.Add("1", "x,y")
        Dim w As New IO.StringWriter()
        DataTableHelper.ProduceCSV(dt, w, True)
        ' A field that holds a comma is quoted. The third argument writes the header line. Each
        ' line ends with the writer's NewLine.
        Assert.Equal("a,b" & w.NewLine & "1,""x,y""" & w.NewLine, w.ToString())
    End Sub
End Class
