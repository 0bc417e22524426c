' Edits the users assigned to one customer's licences in a grid and writes them back through
' cls_customerfile. On load, the existing users are fetched and padded with blank rows up to the
' licence count. Saving first checks that some row has the role "Leitung" and that every named
' user has a role. Only then are the rows written, the file saved and the calling form refreshed
' and shown again. The CellValueChanged handler asks for confirmation before the current Windows
' user gives up their own "Leitung" role.
Namespace Loader
Public Class frm_userForm
    Private customerFile As cls_customerfile
    Private myCustomer As cls_customer
    ''' <summary>
    ''' Stays Nothing when the two-argument constructor is used, so every use of it goes through the
    ''' ?. operator.
    ''' </summary>
    Private sentForm As frm_licadmin
    '*******************************************************************************************
    Public Sub New(ByVal U As cls_customer, uf As cls_customerfile)
        InitializeComponent()

        Me.myCustomer = U
        Me.customerFile = uf
    End Sub

    '*******************************************************************************************
    Public Sub New(ByVal U As cls_customer, uf As cls_customerfile, sf As Object)
        InitializeComponent()

        Me.myCustomer = U
        Me.customerFile = uf
        Me.sentForm = sf
    End Sub
    '*******************************************************************************************
    Private Sub frm_userForm_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        ' Brings the calling form back whenever this form closes, whether the user saved or
        ' cancelled.
        Me.sentForm?.Show()
    End Sub
    '*******************************************************************************************
    Private Sub frm_userForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Dim dt As DataTable
        Try
            ' If loading fails, the file is closed, utils.FormAbort is set and no rows are shown.
            dt = customerFile.getUsers(myCustomer.license)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Achtung")
            customerFile.closeAndQuit()
            utils.FormAbort = True
            Exit Sub
        End Try

        ' Adds blank rows so the grid has one row per licence. With a licence count of 5 and 3
        ' stored users, i runs from 4 to 5 and two rows are added, giving 5. If the stored users
        ' already reach the count, no rows are added.
        Dim iNewRowOffset = dt.Rows.Count + 1
        For i As Integer = iNewRowOffset To myCustomer.license
            dt.Rows.Add(New Object() {"", "", "", ""})
        Next

        For l_index As Integer = 0 To dt.Rows.Count - 1
            ' Copies row by row because the grid is filled directly rather than bound to the
            ' table.
            DataGridView1.Rows.Add(dt.Rows(l_index).ItemArray)
        Next

    End Sub

    '*******************************************************************************************
    Private Sub btn_SaveTable_Click(sender As Object, e As EventArgs) Handles btn_saveTable.Click

        ' The checks run before anything is written, so a rejected table leaves the file
        ' unchanged.
        If check4Admin() = False Then
            MessageBox.Show("Mindestens ein eingetragener Benutzer muss die Rolle Leitung haben." & vbCrLf & _
                            "Nur die Rolle Leitung hat das Recht die \LicAdmin\lizenzdat.xls wieder zu öffnen!", "Achtung!")
            Exit Sub
        End If
        If emptyUserRole() = True Then
            MessageBox.Show("Alle eingetragenen Benutzer müssen eine Rolle zugewiesen bekommen.", "Achtung!")
            Exit Sub
        End If
        Dim bSuccess = customerFile.setUsers(DataGridView1)
        If bSuccess = False Then
            MessageBox.Show("Die Benutzer konnten nicht in die Datei lizenzdat.xls geschrieben werden.", "Achtung!")
            Exit Sub
        End If
        customerFile.saveOnly()
        ' The calling form's licence usage is updated only after a successful save.
        sentForm?.usedLicUpdate()
        sentForm?.Show()
        Me.Close()
    End Sub
    '*******************************************************************************************
    Private Sub btn_cancel_Click(sender As Object, e As EventArgs) Handles btn_cancel.Click
        Me.Close()
    End Sub

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Function check4Admin() As Boolean
        Dim sRole As String
        For i = 0 To DataGridView1.RowCount - 1
            Try
                ' A cell with no value makes ToString throw, and that row then counts as having no
                ' role.
                sRole = DataGridView1.Rows(i).Cells("Role").Value.ToString
            Catch ex As Exception
                sRole = ""
            End Try

            ' One matching row is enough. A grid whose only role "Leitung" sits on a row with no
            ' user name still passes.
            If sRole = "Leitung" Then
                Return True
            End If
        Next
        Return False
    End Function

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Function countUsers() As Long
    End Function

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Function emptyUserRole() As Boolean
        Dim iCntUsers As Long = countUsers()

        ' Clears the selection so the only highlighted cell is the one pointed out by this check.
        DataGridView1.ClearSelection()
        Dim sRole As String
        Dim sWinUserName As String
        For i = 0 To DataGridView1.RowCount - 1
            Try
                sWinUserName = DataGridView1.Rows(i).Cells("WinUserName").Value
            Catch ex As Exception
                sWinUserName = ""
            End Try
            ' Rows without a user name are blank licence slots and need no role.
            If sWinUserName = "" Then
                Continue For
            End If

            Try
                sRole = DataGridView1.Rows(i).Cells("Role").Value.ToString
            Catch ex As Exception
                ' Selects the first offending Role cell so the user can see which row needs a role
                ' before the message appears.
                DataGridView1.Rows(i).Cells("Role").Selected = True
                Return True
            End Try

            If sRole = "" Then
                DataGridView1.Rows(i).Cells("Role").Selected = True
                Return True
            End If
        Next
        Return False

    End Function
    '*******************************************************************************************
    Private Sub DataGridView1_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView1.CellValueChanged
        If e.RowIndex < 0 Then Exit Sub
        Try
            ' Changes on rows with no user name are ignored. If reading the name fails, nothing is
            ' checked.
            If DataGridView1.Rows(e.RowIndex).Cells("WinUserName").Value = "" Then
                Exit Sub
            End If
        Catch ex As Exception
            Exit Sub
        End Try

        If DataGridView1.Columns(e.ColumnIndex).Name = "Role" Then
            ' The prompt appears only when the edited row belongs to the Windows user running the
            ' program.
            If DataGridView1.Rows(e.RowIndex).Cells("WinUserName").Value = utils.readWusername() Then
                If DataGridView1.Rows(e.RowIndex).Cells(e.ColumnIndex).Value <> "Leitung" Then
                    Dim dlgResult = MessageBox.Show("Sind Sie sicher, dass Sie Ihre Leitungsrolle abgeben wollen?" & vbCrLf & _
                                                    "Nur Benutzer mit der Rolle Leitung können die Lizenzverwaltung wieder öffnen.", "Achtung", MessageBoxButtons.YesNo)
                    If dlgResult = Windows.Forms.DialogResult.No Then
                        ' Answering No puts "Leitung" back. This raises the event again, but with
                        ' the value "Leitung" no second prompt appears.
                        DataGridView1.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = "Leitung"
                    End If
                End If
            End If
        End If

    End Sub

    Private Sub btn_info_Click(sender As Object, e As EventArgs) Handles btn_info.Click
        ' The role names in this text match those used in the grid, and the checks above test for
        ' "Leitung".
        MessageBox.Show("Kurzbeschreibung zu den Rollen:" & vbCr & vbCr & _
                        "Leitung: uneingeschränkter Zugriff auf alle Funktionen und alle Fälle" & vbCr & vbCr & _
                        "Fallbearbeitung: eingeschränkt auf Fallbearbeitung, kann keine Benutzerrechte ändern und hat keinen Zugriff auf die zentrale Fallverwaltung." & vbCr & vbCr & _
                        "Sekretariat: zusätzlich zu den Einschränkungen der Rolle ‚Fallbearbeitung‘ kein Zugriff auf Aktennotizen und Beratungsverlauf." & vbCr & vbCr & _
                        "Assistenz: kann ausschließlich Gläubigeradressen eingeben." & vbCr & vbCr & _
                        "Detaillierte Informationen finden Sie im Benutzerhandbuch.")
    End Sub
End Class
End Namespace
