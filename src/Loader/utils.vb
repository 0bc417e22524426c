' Shared helpers for the loader: reading keys from settings.ini beside the executable through the
' Win32 profile API, reading a named value under HKLM\SOFTWARE\InsOManager, user and machine
' names, filename sanitising, migrating an old customer workbook, and opening a mail draft.
' readDataDir and findPath feed migrateCustomerfile, which opens the old workbook through
' cls_customerfile and adds a deputy sheet with named column ranges. It then assigns user roles,
' re-protects the workbook, saves it under the DataDir folder and deletes the old file only after
' a successful save.
Namespace Loader
Module utils


    Public Const customerFileOld As String = "\LicAdmin\kundendat.xls"
    Public Const customerFileName As String = "lizenzdat.xls"
    ''' <summary>
    ''' customerFile starts with a backslash because migrateCustomerfile appends it directly to the
    ''' DataDir value, so DataDir is expected without a trailing separator.
    ''' </summary>
    Public Const customerFile As String = "\LicAdmin\" & customerFileName

    Private Const PASSWORD As String = "<WORKBOOK_PASSWORD>"
    Private Const STANDBY As String = "Urlaubsvertretung"

    ''' <summary>
    ''' These names become workbook-level ranges over columns A to D of the deputy sheet, and each
    ''' also serves as that column's row-1 header text.
    ''' </summary>
    Public Const RG_OPERATOR As String = "Mitarbeiter"
    Public Const RG_STANDBY As String = "Vertretung"
    Public Const RG_STANDIN_START As String = "Vertretung_von"
    Public Const RG_STANDIN_END As String = "Vertretung_bis"

    Public Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" _
        (ByVal lpApplicationName As String, _
       ByVal lpKeyName As String, _
       ByVal lpDefault As String, _
       ByVal lpReturnedString As String, _
       ByVal nSize As Int32, _
       ByVal lpFileName As String) As Int32

    Public Const VersionNumber As String = "8"

    Public FormAbort As Boolean = False


    Public Function sGetINI(ByVal sINIFile As String, ByVal sSection As String, _
                            ByVal sKey As String, ByVal sDefault As String) As String
        ' Rueckgabe der Einstellung aus INI
        Dim r As Integer
        ' The API writes into this 255-character buffer and returns the number of characters
        ' copied, excluding the terminator, so Substring(0, r) cuts off the unused padding; longer
        ' values come back truncated.
        Dim sTemp As String = Space(255)

        r = GetPrivateProfileString(sSection, sKey, sDefault, sTemp, 255, sINIFile)
        sGetINI = sTemp.Substring(0, r)

    End Function

    Public Function readDataDir()

        Dim myFile As String = findPath() & "\settings.ini"
        Dim mySection As String = "Settings"
        Dim mykey As String = "DataDir"

        ' A missing key or file yields the default "?", so callers receive "?" rather than an
        ' empty string.
        Return sGetINI(myFile, mySection, mykey, "?")

    End Function

    Public Function readComputerName() As String

        Return System.Environment.GetEnvironmentVariable("COMPUTERNAME")

    End Function

    Public Function readWusername() As String
        Return Environment.UserName
    End Function


    Public Function settingsUsername() As String

        Dim myFile As String = findPath() & "\settings.ini"
        Dim mySection As String = "Settings"
        Dim mykey As String = "CommonUser"
        Dim myRes As String = sGetINI(myFile, mySection, mykey, "?")

        Return myRes

    End Function

    ''' <summary>
    ''' Each character outside ASCII letters, digits, space, +, -, _ and # becomes "1", so the
    ''' length is kept: "Müller/AG" gives "M1ller1AG", and an empty name gives "".
    ''' </summary>
    Public Function ReplaceSpecialChars(ByVal name As String) As String
        Dim tmp As String = ""

        For Each c As Char In name
            If (c >= "A" And c <= "Z") Or (c >= "a" And c <= "z") Or (c >= "0" And c <= "9") Or c = " " Or
                c = "+" Or c = "-" Or c = "_" Or c = "#" Then
                tmp = tmp & c
            Else
                tmp = tmp & "1"
            End If
        Next

        Return tmp
    End Function

    Public Function uFileDir() As String
        Return Environ("AppData") & "\InsOManager\"
    End Function


    'Umstellung auf neues Verfahren zum abrufen des Programmpfades
    Public Function findPath()
        Return Application.StartupPath
    End Function

    ''' <summary>
    ''' myVal names a value under HKLM\SOFTWARE\InsOManager, opened read-only. Without read rights a
    ''' message is shown and the function returns Nothing. A missing subkey makes OpenSubKey return
    ''' Nothing, so GetValue raises NullReferenceException, which is rethrown. A missing or empty
    ''' value compares equal to "" and raises "Wert in Registry ist leer".
    ''' </summary>
    Public Function readRegVals(ByVal myVal) As String

        Dim ergebnis As String = CType(myVal, String)
        Dim skey As Microsoft.Win32.RegistryKey

        Try
            skey = My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\InsOManager", False)

        Catch ex As System.Security.SecurityException
            ergebnis = ""
            MessageBox.Show("Kein Leserecht fuer die Registry.")
            Exit Function

        Catch ex As ArgumentNullException
            ergebnis = ""
            Throw New Exception("Programm Subkey nicht gefunden in Registry.")

        End Try

        Try
            ergebnis = CType(skey.GetValue(CType(ergebnis, String)), String)

        Catch ex As System.NullReferenceException
            ergebnis = ""
            Throw New Exception("Programm Subkey nicht gefunden in Registry.")
        End Try

        If ergebnis = "" Then
            Throw New Exception("Wert in Registry ist leer.")
        End If

        Return ergebnis

    End Function

    Public Function migrateCustomerfile(ByVal customerFileNameOld As String) As Boolean

        Dim obj As cls_customerfile
        Dim row As Long
        Dim userName As String



        Try
            obj = New cls_customerfile(customerFileNameOld)

            With obj.myBook
                ' The closing Protect call sets both structure and windows protection with the
                ' same password after the sheets have been added and hidden.
                .Protect(PASSWORD, Structure:=False, Windows:=False)

                ' With exactly two worksheets an extra sheet is appended first, so the deputy
                ' sheet always lands after at least three others.
                If .Worksheets.Count = 2 Then
                    .Worksheets.Add(, .Sheets(.Worksheets.Count))
                End If

                obj.myBook.Windows(1).Visible = True

                ' Adding after the last sheet makes the new sheet last, which is why
                ' Worksheets(Count) is the one renamed.
                .Worksheets.Add(, .Sheets(.Worksheets.Count))
                .Worksheets(.Worksheets.Count).Name = STANDBY

                .Names.Add(RG_OPERATOR, .Worksheets(STANDBY).Columns("A:A"))
                .Names.Add(RG_STANDBY, .Worksheets(STANDBY).Columns("b:b"))
                .Names.Add(RG_STANDIN_START, .Worksheets(STANDBY).Columns("c:c"))
                .Names.Add(RG_STANDIN_END, .Worksheets(STANDBY).Columns("d:d"))

                .Names.Add(cls_customerfile.ColUserRole, .Worksheets(cls_customerfile.UserSheetName).Columns("d:d"))

                ' Column P of the "Kunde" sheet is named "encryption"; its second row is set to
                ' "on" before that sheet is hidden.
                .Names.Add("encryption", .Worksheets("Kunde").Columns("p:p"))
                .Worksheets("Kunde").range("encryption").rows(2) = "on"
                .Worksheets("Kunde").visible = False

                With .Worksheets(STANDBY)
                    .Range(RG_OPERATOR).Rows(1).Value = RG_OPERATOR
                    .Range(RG_STANDBY).Rows(1).Value = RG_STANDBY
                    .Range(RG_STANDIN_START).Rows(1).Value = "Vertretung von"
                    .Range(RG_STANDIN_END).Rows(1).Value = "Vertretung bis"
                    .Columns("A:D").EntireColumn.AutoFit
                    .visible = False
                End With

                With .Worksheets(cls_customerfile.UserSheetName)
                    obj.setSheet(cls_customerfile.UserSheetName)
                    ' The array's first-dimension upper bound is used as the last data row; the
                    ' loop starts at 2 to skip the header row.
                    Dim lastRows(,) As Object = obj.getArray()
                    Dim rowsUpper As Long = lastRows.GetUpperBound(0)

                    .Range(cls_customerfile.ColUserRole).Rows(1).Value = "Rolle"
                    For row = 2 To rowsUpper
                        userName = CType(.Range(cls_customerfile.ColUserName).rows(row).value(), String)
                        ' Only names longer than one character get RoleAdmin; rows with an empty
                        ' or one-character name keep an empty role cell.
                        If Len(userName) > 1 Then
                            .Range(cls_customerfile.ColUserRole).Rows(row).Value = cls_customerfile.RoleAdmin
                        End If
                    Next
                    .visible = False
                End With

                .Protect(PASSWORD, Structure:=True, Windows:=True)

            End With

            ' The old file is deleted only after the save succeeds; a failed delete just shows a
            ' message and the migration still returns True.
            If obj.saveAsCloseAndQuit(readDataDir() & customerFile) Then
                Try
                    My.Computer.FileSystem.DeleteFile(customerFileNameOld)
                Catch myEx As Exception
                    MessageBox.Show("Beim Löschen des Datenfiles \LicAdmin\kundendat.xls ist der folgende Fehler aufgetreten." & vbNewLine _
                                    & myEx.Message & vbNewLine & vbNewLine _
                                    & "Bitte löschen Sie den folgenden File manuell." & vbNewLine _
                                    & customerFileNameOld, "Achtung")
                End Try
            Else
                Return False
            End If

        Catch ex As Exception
            MessageBox.Show("Es gibt ein Problem beim Migrieren der alten Kundendatei!" & vbNewLine & ex.Message, "Achtung")
            ' obj stays Nothing if the cls_customerfile constructor threw, so closeAndQuit is only
            ' called on an opened workbook.
            If Not obj Is Nothing Then obj.closeAndQuit()
            Return False
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Subject and body are concatenated into the mailto URI without encoding, and the whole URI is
    ''' wrapped in double quotes (Chr(34)) so xdg-open receives it as a single argument. Any start
    ''' failure surfaces as an exception with a German message rather than a False result.
    ''' </summary>
    Public Function OpenEmail(ByVal EmailAddress As String, Optional ByVal Subject As String = "", Optional ByVal Body As String = "") As Boolean

        Dim sRes As Boolean = True

        ' Build our mail-to command
        Dim mailToCmd As String = "mailto:" & EmailAddress & "?subject=" & Subject & "&body=" & Body

        Try
            ' Open the users preferred mail program with our command (through xdg-open: Mono's
            ' shell execute of a mailto: address fails even where xdg-open is on the PATH)
            System.Diagnostics.Process.Start("xdg-open", Chr(34) & mailToCmd & Chr(34))
        Catch ex As Exception
            sRes = False
            Throw New Exception("E-Mail Nachricht konnte nicht im Postausgang erstellt werden.")
        End Try

        Return sRes
    End Function
End Module

End Namespace
