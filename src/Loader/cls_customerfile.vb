' Reads and writes a licensing workbook through Excel interop. A customer sheet holds one record
' in row 2 of named ranges, and a user sheet lists licensed Windows users. Customer values move
' between row 2 and a cls_customer object. Users are searched, counted, loaded into a cached
' DataTable and written back from a grid or table. In getUsers, the license count is stored first,
' analyseArray then sets the shared size and user flags, adjustColumns shapes the table, and rows
' are copied up to the license limit.
Imports Microsoft.Office.Interop

Namespace Loader
Public Class cls_customerfile
    Inherits cls_excelfile
    Public Const CustomerSheetName As String = "Kunde"
    Public Const UserSheetName As String = "Lizenzen"
    ''' <summary>
    ''' Range names of the user columns; they also become the DataTable column names and, through
    ''' setUsers(DataTable), the header row written back.
    ''' </summary>
    Public Const ColUserName As String = "WinUserName"
    Public Const ColUserFirstName As String = "FirstName"
    Public Const ColUserLastName As String = "LastName"
    Public Const ColUserRole As String = "Role"
    ''' <summary>
    ''' Display captions; only HeaderUserRole is used here, for old files whose sheet has no role
    ''' header.
    ''' </summary>
    Public Const HeaderUserName As String = "Windows Benutzername"
    Public Const HeaderUserFirstName As String = "Vorname"
    Public Const HeaderUserLastName As String = "Nachname"
    Public Const HeaderUserRole As String = "Rolle"
    ''' <summary>
    ''' Only RoleAdmin is checked here: it grants editing in getUsers and is given to every user of
    ''' an old-format file.
    ''' </summary>
    Public Const RoleAdmin As String = "Leitung"
    Public Const RoleAgent As String = "Fallbearbeitung"
    Public Const RoleSecretary As String = "Sekretariat"
    Public Const RoleAssistance As String = "Assistenz"
    Dim myCustomerFile As cls_excelfile
    ''' <summary>
    ''' Created once per instance: getUsers clears only its rows, so columns added by adjustColumns
    ''' on the first call persist.
    ''' </summary>
    Dim myTable As DataTable = New DataTable
    ''' <summary>
    ''' Set by analyseArray from the array bounds; getUsers then trims arrHeight, which counts rows
    ''' including the header.
    ''' </summary>
    Dim arrHeight As Integer
    Dim arrWidth As Integer
    ''' <summary>
    ''' Set by getUsers before analyseArray reads it to decide licenseShrunk.
    ''' </summary>
    Dim licenseNumber As Long
    Dim userIndex As Integer
    Dim oldVersion As Boolean
    Dim userFound, userIsAdmin As Boolean
    Dim licenseShrunk As Boolean

    Public Sub New(ByVal fn As String)
        MyBase.New(fn)
    End Sub

    Public Function searchUser(ByVal nbrLicences As Long) As Boolean
        Dim user As New cls_user()
        activateSheet(UserSheetName)
        Return searchexpr(user.winusername, "winusername", nbrLicences)
    End Function
    Public Function searchUser() As Boolean
        Dim user As New cls_user()
        Dim st As String
        activateSheet(UserSheetName)
        ' The base two-argument searchexpr returns text; an empty string means no match.
        st = searchexpr(user.winusername, "winusername")
        If st = "" Then
            Return False
        Else : searchUser = True : End If
    End Function
    Public Function countUsedLic(ByVal nbrLicences As Long) As Long
        activateSheet(UserSheetName)
        Return countUsedCells("winusername", nbrLicences)
    End Function
    Public Function countUsedLic() As Long
        activateSheet(UserSheetName)
        Return countUsedCells("winusername")
    End Function
    'sucht den Namen eines Range anhand seiner Spaltenbezeichnung
    Private Function getColName(ByVal nam As String, ByVal names As Hashtable) As String
        ' Reverse lookup: returns the first key whose value equals nam; with no match the function
        ' ends without Return and yields Nothing.
        For Each de As DictionaryEntry In names
            If nam = de.Value Then
                Return de.Key
            End If
        Next
    End Function

    Public Function getCustomer() As cls_customer
        ' Any activation failure is replaced by a generic message, and the original exception is
        ' dropped.
        Try
            activateSheet(CustomerSheetName)
        Catch ex As Exception
            Throw New Exception("Blatt Kunde konnte nicht gefunden werden.")
        End Try
        getCustomer = New cls_customer
        Try
            ' Every value comes from row 2 of a workbook name, the single customer record; one
            ' missing name aborts the whole read.
            getCustomer.processID = GetRangeValueByRow("processID", 2)
            getCustomer.institution = GetRangeValueByRow("institution", 2)
            getCustomer.localIdentifier = GetRangeValueByRow("localIdentifier", 2)
            getCustomer.confirmationkey = GetRangeValueByRow("confirmationkey", 2)
            getCustomer.license = GetRangeValueByRow("license", 2)
            getCustomer.verifykey = GetRangeValueByRow("verifykey", 2)
            getCustomer.verifydat = GetRangeValueByRow("verifydat", 2)
            getCustomer.email = GetRangeValueByRow("email", 2)
            getCustomer.version = GetRangeValueByRow("version", 2)
            getCustomer.apptype = GetRangeValueByRow("apptype", 2)
            getCustomer.saleconfirmed = GetRangeValueByRow("saleconfirmed", 2)
            ' Built from fields already read, in the fixed order
            ' version|apptype|license|confirmationkey|localIdentifier, e.g. 3|1|10|AB|X1; changing
            ' the order changes the result.
            getCustomer.stringToEncode = CType(getCustomer.version, String) & "|" & CType(getCustomer.apptype, String) & "|" & CType(getCustomer.license, String) & "|" & _
                getCustomer.confirmationkey & "|" & getCustomer.localIdentifier
            getCustomer.encryption = GetRangeValueByRow("encryption", 2)
        Catch ex As Exception
            Throw New Exception("Range wurde nicht gefunden. Wert konnte nicht gelesen werden.")
        End Try
    End Function

    Public Sub setCustomer(ByVal customer As cls_customer)
        Try
            activateSheet(CustomerSheetName)
        Catch ex As Exception
            ' The message box appears before the exception propagates, so the user sees it even if
            ' a caller handles the exception.
            MessageBox.Show("Kundendaten konnten nicht geschrieben werden.")
            Throw New Exception("Datei lizenzdat.xls ist schreibgeschützt, fehlerhaft oder nicht verfuegbar.")
        End Try
        Try
            ' Writes the same row-2 cells getCustomer reads, except encryption, which this class
            ' only reads.
            SetRangeValueByRow("processID", 2, customer.processID)
            SetRangeValueByRow("institution", 2, customer.institution)
            SetRangeValueByRow("localIdentifier", 2, customer.localIdentifier)
            SetRangeValueByRow("confirmationkey", 2, customer.confirmationkey)
            SetRangeValueByRow("license", 2, customer.license)
            SetRangeValueByRow("verifykey", 2, customer.verifykey)
            SetRangeValueByRow("verifydat", 2, customer.verifydat)
            SetRangeValueByRow("email", 2, customer.email)
            SetRangeValueByRow("apptype", 2, customer.apptype)
            SetRangeValueByRow("version", 2, customer.version)
            SetRangeValueByRow("saleconfirmed", 2, customer.saleconfirmed)
        Catch ex As Exception
            Throw New Exception("Range wurde nicht gefunden, Wert konnte nicht gesetzt werden.")
        End Try

    End Sub

    Public Function getUserRole(ByVal user As String) As String
        ' Uses setSheet rather than activateSheet. A user not on the sheet yields an empty string,
        ' and converting that to Long throws.
        setSheet(UserSheetName)
        Dim row As Long = CType(searchexpr(user, ColUserName), Long)
        Return getExpr(ColUserRole, row)
    End Function

    Public Function getUser(ByVal user As String) As cls_user
        getUser = New cls_user(user)
        ' Selects no sheet, so the user sheet must already be active; the same Long conversion
        ' throws when the user is absent.
        Dim row As Long = CType(searchexpr(user, ColUserName), Long)
        getUser.firstname = getExpr(ColUserFirstName, row)
        getUser.lastname = getExpr(ColUserLastName, row)
        getUser.role = getExpr(ColUserRole, row)

    End Function

    ''' <summary>
    ''' Compares case-insensitively and checks only the first nbrLicences + 1 cells of the named
    ''' range on the user sheet; empty cells are skipped but still counted. With nbrLicences = 2 the
    ''' counter reaches 3 on the third cell and the loop stops there.
    ''' </summary>
    Public Overloads Function searchexpr(ByVal expr As String, ByVal rangeName As String, ByVal nbrLicences As Long) As Boolean
        Dim myValue As String
        Dim rangeCounter As Long = 0
        For Each rng As Object In myBook.Worksheets(UserSheetName).Range(rangeName)
            myValue = rng.value
            If Not String.IsNullOrEmpty(myValue) Then
                If expr.ToUpper = myValue.ToUpper Then
                    Return True
                End If
            End If
            rangeCounter = rangeCounter + 1
            If rangeCounter > nbrLicences Then

                Exit For
            End If
        Next
        Return False
    End Function
    'Gibt den Benutzer- und Rollen-Bereich im Excel-file als table zurueck
    'Die Methode ist relevant für aeltere Versionen, welche das Feld Role noch nicht kannten. Es gibt also Kunden, bei
    'welchen trotz aktueller Version der User Role fehlt. Diese Methode beruecksichtigt solche Faelle.
    Public Function getUsers(ByVal licenses As String) As DataTable
        ' licenses is converted implicitly to Long; this must happen before analyseArray, which
        ' reads licenseNumber.
        licenseNumber = licenses
        Dim arr As Object(,)
        Dim allVals(3) As String
        Dim i As Integer
        Dim j As Integer
        activateSheet(UserSheetName)
        myTable.Clear()
        ' Used as a 1-based array with the header in row 1 and the Windows user name in column 1.
        arr = getArray()

        If Not arr Is Nothing Then
            analyseArray(arr)
            ' Only a current-format file restricts editing: the current user must be listed as
            ' Leitung. If that user is absent, the flag stays false and this throws as well.
            If oldVersion = False And userIsAdmin = False Then
                Throw New Exception("Sie  können die Benutzer nicht ändern, weil Sie nicht mit der Rolle Leitung in der Datei lizenzdat.xls eingetragen sind.")
            End If
            adjustColumns(arr)
            ' Number of data rows below the header.
            Dim lastRow As Integer = arrHeight - 1
            ' An old file lacking the current user gets that user added first as Leitung. When the
            ' sheet already holds exactly licenseNumber users, one row is dropped so the total
            ' stays at the limit: licenses 3 with header plus 3 users gives lastRow 3 and
            ' arrHeight 3, so rows 2..3 plus the added user make 3.
            If oldVersion And userFound = False Then
                myTable.Rows.Add(readWusername, "", "", RoleAdmin)
                If lastRow = licenseNumber Then
                    arrHeight = arrHeight - 1
                End If
            End If
            ' Caps output at header plus licenseNumber rows: licenses 3 and six array rows set
            ' arrHeight to 4, so rows 2 to 4 are copied. analyseArray has already moved the
            ' current user into row 2, so that user survives the cut.
            If licenseNumber + 1 <= arrHeight Then
                arrHeight = CInt(licenseNumber + 1)
            End If
            For i = 2 To arrHeight
                For j = 1 To arrWidth
                    ' allVals is reused for every row; Rows.Add copies its values, so reuse does
                    ' not alter rows already added.
                    allVals(j - 1) = arr(i, j)
                Next

                If oldVersion = True Then
                    ' Old files have no role column, so every user is shown as Leitung.
                    allVals(3) = RoleAdmin
                    If allVals(0) = readWusername() Then
                        allVals(3) = RoleAdmin
                    End If
                End If
                myTable.Rows().Add(allVals)
            Next
        End If

        Return myTable
    End Function
    Private Sub adjustColumns(ByVal arr As Array)
        ' The column count tells whether the cached table is new, lacks the role column, or is
        ' already complete.
        Select Case myTable.Columns.Count
            Case 0
                myTable.Columns().Add().ColumnName = ColUserName
                myTable.Columns().Add().ColumnName = ColUserFirstName
                myTable.Columns().Add().ColumnName = ColUserLastName
                myTable.Columns().Add().ColumnName = ColUserRole
                For i As Integer = 1 To arrWidth
                    ' Captions come from the sheet's header row; an old file has only three
                    ' headers, so the role caption is set from HeaderUserRole.
                    myTable.Columns().Item(i - 1).Caption = arr(1, i)
                Next
                If oldVersion = True Then
                    myTable.Columns().Item(3).Caption = HeaderUserRole
                End If
            Case 3
                myTable.Columns().Add().ColumnName = ColUserRole
                myTable.Columns().Item(3).Caption = HeaderUserRole
            Case 4

        End Select
    End Sub

    Private Sub analyseArray(ByVal arr As Array)
        'Eledigen von unwichtigen Zeilen, Bestimmen des oldVersion Flag
        'Achtung! Die Berechnung ist erst gueltig, nachdem nach dem User gesucht wurde
        oldVersion = False
        userFound = False
        userIsAdmin = False
        ' For the 1-based array from getArray, the upper bounds equal the row count including the
        ' header and the column count.
        arrHeight = arr.GetUpperBound(0)
        arrWidth = arr.GetUpperBound(1)
        ' Three columns mark a file written before the role column existed.
        If arrWidth = 3 Then
            oldVersion = True
        End If
        ' Fewer licenses than data rows means getUsers will cut rows.
        If licenseNumber < arrHeight - 1 Then
            licenseShrunk = True
        Else
            licenseShrunk = False
        End If

        For i As Integer = 2 To arrHeight
            ' Case-insensitive search from row 2 for the current Windows user; the first match
            ' wins.
            If arr(i, 1).ToString.ToUpper = readWusername.ToUpper Then
                userIndex = i
                userFound = True
                Exit For
            End If
        Next
        If userFound = True And oldVersion = False Then
            ' The role check applies only to current-format files, where column 4 holds the role.
            If arr(userIndex, 4) = RoleAdmin Then
                userIsAdmin = True
            End If

        End If
        ' Moves the current user into row 2 by swapping whole rows, so the cut in getUsers keeps
        ' that user. Array is a reference type, so the swap changes the caller's array.
        If licenseShrunk = True And userFound = True AndAlso userIndex <> 2 Then
            Dim buffer As String
            For j As Integer = 1 To arrWidth
                buffer = arr(userIndex, j)
                arr(userIndex, j) = arr(2, j)
                arr(2, j) = buffer
            Next
            userIndex = 2
        End If
    End Sub
    Public Function setFirstUser(ByVal customer As cls_customer, ByVal role As String) As Object
        activateSheet(UserSheetName)
        ' Only fills an empty first user slot; a non-empty first entry is left unchanged.
        If GetRangeValueByRow("winusername", 2) = "" Then
            SetRangeValueByRow("winusername", 2, readWusername)
            SetRangeValueByRow(ColUserRole, 2, role)
        End If

    End Function

    Public Function setUsers(ByVal gv As DataGridView) As Boolean
        activateSheet(UserSheetName)
        Dim arr As Object(,)
        Dim myIndex As Integer
        Dim val As String
        Dim nbrCol As Long
        Dim nbrRow As Long
        nbrRow = gv.RowCount()
        nbrCol = gv.ColumnCount()
        ' Row 0 holds headers and rows 1..nbrRow hold data; columns are 0-based.
        ReDim arr(nbrRow, nbrCol - 1)
        Dim ArrIndex As Integer = 0
        For Each col As DataGridViewColumn In gv.Columns
            arr(0, ArrIndex) = col.HeaderText
            ArrIndex = ArrIndex + 1
        Next
        Dim i As Integer = 1
        ' Rows with an empty first cell are skipped and the rest are packed upward, leaving the
        ' unused rows at the end as Nothing.
        For Each row As DataGridViewRow In gv.Rows
            myIndex = 0
            Try
                val = row.Cells(0).Value.ToString()
            Catch ex As Exception
                val = ""
            End Try
            If val <> "" Then
                For Each cell As DataGridViewCell In row.Cells
                    Try
                        ' A cell without a value makes ToString throw; the catch turns that into
                        ' an empty string.
                        val = cell.Value.ToString()
                    Catch ex As Exception
                        val = ""
                    End Try

                    arr(i, myIndex) = val
                    myIndex = myIndex + 1
                Next
                i = i + 1
            End If
        Next
        Return writeToFile(arr)
    End Function
    Private Function writeToFile(ByRef arr As Array) As Boolean
        ' Files from before the role column lack the Role name, so it is created over column D of
        ' the user sheet before setArray writes.
        If Not nameExist(ColUserRole) Then
            myBook.Names.Add(ColUserRole, myBook.Worksheets(UserSheetName).Columns("d:d"))
        End If
        Return setArray(arr)
    End Function

    Public Function setUsers(ByVal dt As DataTable) As Boolean

        activateSheet(UserSheetName)
        Dim arr As Object(,)
        Dim i As Integer
        Dim val As String
        Dim nbrCol As Long
        Dim nbrRow As Long
        nbrRow = dt.Rows.Count
        nbrCol = dt.Columns.Count
        ReDim arr(nbrRow, nbrCol - 1)
        Dim ArrIndex As Integer = 0
        For Each col As DataColumn In dt.Columns
            ' The header row uses internal column names rather than captions, unlike the grid
            ' overload.
            arr(0, ArrIndex) = col.ColumnName
            ArrIndex = ArrIndex + 1
        Next
        Dim k As Integer = 1
        For Each row As DataRow In dt.Rows
            For i = 0 To nbrCol - 1
                ' Null or empty values stay Nothing; others get a leading apostrophe so Excel
                ' stores them as text. Every table row keeps its position, empty or not.
                If Not row.IsNull(i) AndAlso Not String.IsNullOrEmpty(row(i)) Then
                    val = "'" & row(i)
                    arr(k, i) = val
                End If
            Next
            k = k + 1
        Next
        Return writeToFile(arr)
    End Function

    Public Function nameExist(ByVal name As String) As Boolean
        ' Linear scan over all workbook names; returns on the first exact match.
        For Each ctrl As Excel.Name In myBook.Names
            If ctrl.Name = name Then
                Return True
            End If
        Next
        Return False
    End Function


End Class
End Namespace
