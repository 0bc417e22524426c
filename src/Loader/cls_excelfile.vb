' Drives one Excel instance through COM interop. A constructor starts Excel and may open a
' workbook, a worksheet is chosen, and cells or named ranges are read, searched, counted or
' bulk-replaced. A close method then saves or discards the workbook, quits Excel and clears the
' references. Range methods use mySheet, which only the three-argument constructor, setSheet and
' activateSheet assign, so one of those must run first. After any close method the object cannot
' be reused, because releaseMyObjects clears the workbook and application.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports Excel = Microsoft.Office.Interop.Excel

Namespace Loader
Public Class cls_excelfile
    Private myExcel As Excel.Application
    Private myBooks As Excel.Workbooks
    Public myBook As Excel.Workbook
    Private mySheet As Excel.Worksheet
    Public myRange As Excel.Range


    ''' <summary>
    ''' Starts Excel without opening a workbook or selecting a sheet.
    ''' </summary>
    Public Sub New()
        myExcel = New Excel.Application
    End Sub

    ''' <summary>
    ''' Each failure runs closeExcel before rethrowing with a user-facing message. The second
    ''' message points to the lizenzdat file under readDataDir().
    ''' </summary>
    Public Sub New(wb As String)
        Try
            myExcel = New Excel.Application
            myExcel.DisplayAlerts = False
            myBooks = myExcel.Workbooks
        Catch ex As Exception
            closeExcel()
            Throw New Exception("Es besteht ein Problem mit Ihrer Excel Installation. Excel nicht installiert oder Installation unvollstaendig." + vbCr + "Ausnahmemeldung: " + ex.Message)
        End Try
        Try
            ' The eleventh positional argument of Open, Notify, is passed as False.
            myBook = myBooks.Open(wb, , , , , , , , , , False)
        Catch ex As Exception
            closeExcel()
            Throw New Exception("lizenzdat wurde gefunden, konnte aber nicht geöffnet werden." & vbCr & "Mögliche Gründe: Excel nicht installiert, Dateikorruption, keine Zugriffsrechte. " & vbCr & "Überprüfen Sie die Zugriffsrechte auf die Datei lizenzdat im Verzeichnis " & readDataDir() & "\LicAdmin")
        End Try

    End Sub
    ''' <summary>
    ''' Shows Excel and opens the workbook read-only when ro is True; no sheet is selected.
    ''' </summary>
    Public Sub New(wb As String, ro As Boolean)
        myExcel = New Excel.Application
        myExcel.Visible = True
        myExcel.DisplayAlerts = False
        myBooks = myExcel.Workbooks
        myBook = myBooks.Open(wb, , ro, , , , , , , , False)
    End Sub
    ''' <summary>
    ''' The only constructor that selects a sheet; ws may be a sheet name or index, and the sheet is
    ''' activated.
    ''' </summary>
    Public Sub New(wb As Object, ws As Object, ro As Object)
        myExcel = New Excel.Application
        myExcel.DisplayAlerts = False
        myExcel.Visible = True
        myBooks = myExcel.Workbooks
        myBook = myBooks.Open(wb, , ro)
        mySheet = myBook.Worksheets(ws)
        mySheet.Activate()
    End Sub

    ''' <summary>
    ''' Runs the workbook's organizeStartup macro with the data directory, then the user's and the
    ''' customer's fields in this order, which must match the macro's parameters. If the call fails,
    ''' the user is told and Excel is closed without saving, so callers must not use this object
    ''' afterwards.
    ''' </summary>
    Public Sub passDataDir(mCustomer As cls_customer, user As cls_user)
        Dim myUser As String
        If settingsUsername() = "None" Then
            'winusername
            myUser = readWusername()
        Else
            myUser = settingsUsername()
        End If
        Try
            myExcel.Run("organizeStartup", readDataDir(),
                        user.winusername, user.firstname, user.lastname, user.role,
                        mCustomer.apptype, mCustomer.license, mCustomer.version, mCustomer.encryption)
        Catch ex As Exception
            MessageBox.Show("Organize Startup wurde nicht gefunden. Der InsOManager kann nicht gestartet werden." + vbCr +
                            "Stellen Sie sicher, dass Microsoft Office in der 32-Bit Version und die aktuelle InsOManager-Version installiert ist")
            closeAndQuit()
        End Try

    End Sub

    ''' <summary>
    ''' row counts from 1 within the named range, not the sheet. Any failure, including an unknown
    ''' range name, is rethrown as one generic error.
    ''' </summary>
    Function GetRangeValueByRow(text As String, row As Long) As String

        Try
            Return mySheet.Range(text).Rows(row).value
        Catch ex As Exception
            Throw New Exception("Range nicht gefunden. Wert konnte nicht ermittelt werden.")
        End Try
    End Function

    Sub SetRangeValueByRow(text As String, row As Long, value As String)
        mySheet.Range(text).Rows(row) = value
    End Sub

    Sub setSheet(sheetName As String)
        mySheet = myBook.Worksheets(sheetName)
    End Sub


    Public Function getArray() As Array
        Return DirectCast(mySheet.UsedRange.Value, Object(,))
    End Function

    Public Function setArray(a As Array) As Boolean
        Dim rng As Excel.Range
        Dim row As Long
        Dim col As Long

        rng = mySheet.UsedRange
        ' Counts less one: a 0-based or a 1-based array fills just the cells it holds.
        row = a.GetLength(0) - 1
        col = a.GetLength(1) - 1
        ' Clearing the old used range first removes leftover cells when the new array is smaller
        ' than the old data.
        mySheet.UsedRange.ClearContents()
        rng = mySheet.Range(mySheet.Cells(1, 1), mySheet.Cells(row + 1, col + 1))
        rng.Value = a
        myBook.ActiveSheet.UsedRange()

        Return True
    End Function

    ''' <summary>
    ''' Compares case-insensitively, skips empty cells and stops after nbrLicences+1 cells: with
    ''' nbrLicences 2, cells 1 to 3 are checked. That is one more than countUsedCells(rangeName,
    ''' nbrLicences) reads, since it skips row 1.
    ''' </summary>
    Function searchexpr(expr As String, rangeName As String, nbrLicences As Long) As Boolean
        Dim rowCounter As Long = 0
        For Each rowCurrent In mySheet.Range(rangeName)
            Dim rowstring As String = rowCurrent.value
            If (Not String.IsNullOrEmpty(rowstring)) Then
                If (expr.ToUpper() = rowstring.ToUpper()) Then
                    Return True
                End If
            End If
            rowCounter += 1
            If rowCounter > nbrLicences Then Exit For
        Next rowCurrent
        Return False
    End Function
    ''' <summary>
    ''' index is zero-based, so index 0 reads the range's first row, matching the position the
    ''' String searchexpr returns.
    ''' </summary>
    Function getExpr(rangeName As String, index As Long) As String
        Return mySheet.Range(rangeName).Rows(index + 1).value
    End Function
    ''' <summary>
    ''' Returns the zero-based position of the first case-insensitive match, converted to a string.
    ''' It returns Nothing when no cell up to the sheet's used-row count matches.
    ''' </summary>
    Function searchexpr(expr As String, rangeName As String) As String
        Dim row As Long = mySheet.UsedRange.Rows.count()
        Dim rowCounter As Long = 0
        For Each rowCurrent In mySheet.Range(rangeName)
            Dim rowstring As String = rowCurrent.value
            If (Not String.IsNullOrEmpty(rowstring)) AndAlso (expr.ToUpper() = rowstring.ToUpper()) Then
                Return rowCounter
            End If
            rowCounter += 1
            If rowCounter > row Then Exit For
        Next rowCurrent
    End Function
    ''' <summary>
    ''' Counts non-empty cells in rows 2 to nbrLicences+1 of the range, so row 1 is never counted.
    ''' Empty cells read as Nothing, which the string comparison treats as empty.
    ''' </summary>
    Function countUsedCells(rangeName As String, nbrLicences As Long) As Long
        Dim usedLicences As Long = 0
        Dim current As String
        For l = 2 To (1 + nbrLicences)
            current = mySheet.Range(rangeName).Rows(l).value
            If current <> "" Then
                usedLicences += 1
            End If
        Next
        Return usedLicences
    End Function

    ''' <summary>
    ''' Same count, but it runs up to the used-row count of the whole sheet rather than of the
    ''' range.
    ''' </summary>
    Function countUsedCells(rangeName As String) As Long
        Dim row As Long = mySheet.UsedRange.Rows.count()
        Dim usedLicences As Long = 0
        Dim current As String

        For l = 2 To row
            current = mySheet.Range(rangeName).Rows(l).value
            If current = "" Then
                usedLicences = usedLicences
            Else
                usedLicences += 1
            End If
        Next
        Return usedLicences
    End Function

    Function checkReadOnly()

        If myBook.ReadOnly = True Then
            Return True
        Else
            Return False
        End If
    End Function
    Sub saveOnly()
        Try
            myBook.Save()
        Catch ex As Exception
            MessageBox.Show("Datei konnte nicht gespeichert werden.")
        End Try
    End Sub
    ''' <summary>
    ''' Errors are swallowed, so this can run on constructor failure paths where no workbook was
    ''' opened.
    ''' </summary>
    Sub closeExcel()
        Try
            myExcel.Quit()
            releaseMyObjects()

        Catch ex As Exception
        End Try

    End Sub


    ''' <summary>
    ''' Each step is guarded on its own, so a failed Close still lets Quit run; the workbook is
    ''' discarded without saving.
    ''' </summary>
    Sub closeAndQuit()
        Try
            myBook.Close(False)
        Catch ex As Exception
        End Try
        Try
            myExcel.Quit()
        Catch ex As Exception
        End Try
        releaseMyObjects()
    End Sub

    ''' <summary>
    ''' Saves in Excel 5 format and keeps local changes on a save conflict. On failure the workbook
    ''' is discarded, Excel quits and False is returned.
    ''' </summary>
    Function saveAsCloseAndQuit(fn As String) As Boolean
        Try
            myBook.SaveAs(fn, Excel.XlFileFormat.xlExcel5, , , , , Excel.XlSaveAsAccessMode.xlNoChange, Excel.XlSaveConflictResolution.xlLocalSessionChanges)
        Catch ex As Exception
            MessageBox.Show("Datei " + fn + " konnte nicht gespeichert werden." + vbCr + vbLf + ex.Message, "Achtung")
            closeAndQuit()
            Return False
        End Try
        myBook.Close()
        myExcel.Quit()
        releaseMyObjects()
        Return True
    End Function
    ''' <summary>
    ''' On a failed save the user is told, and the workbook is closed without saving instead.
    ''' </summary>
    Sub saveCloseAndQuit()
        Try
            myBook.Save()
        Catch ex As Exception
            MessageBox.Show("Datei konnte nicht gespeichert werden.")
            closeAndQuit()
            Return
        End Try
        myBook.Close()
        myExcel.Quit()
        releaseMyObjects()
    End Sub
    ''' <summary>
    ''' Clears the sheet, workbook and application fields; myBooks and myRange keep their values.
    ''' </summary>
    Sub releaseMyObjects()
        mySheet = Nothing
        myBook = Nothing
        myExcel = Nothing
    End Sub

    ''' <summary>
    ''' Same as setSheet but also activates the sheet. It always returns True, so failures surface
    ''' as exceptions.
    ''' </summary>
    Function activateSheet(sheetName As String) As Boolean
        mySheet = myBook.Worksheets(sheetName)
        mySheet.Activate()
        Return True
    End Function
End Class
End Namespace
