' Shows the two activation values passed to the constructor and offers to send them by email. The
' constructor stores both as strings, Load writes them into the info text box, and the send button
' passes them to utils.OpenEmail as subject and body. If that call throws, the user is told to
' mail the values by hand and the form stays open; otherwise it closes.
Imports System.Windows.Forms
Namespace Loader
Public Class frm_gosend
    Private processID As String
    Private localID As String

    Public Sub New(pID, lID)
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        processID = CType(pID, String)
        localID = CType(lID, String)

    End Sub

    Private Sub btn_cancel_Click(sender As Object, e As EventArgs)
        Close()
    End Sub

    Private Sub frm_gosend_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        txt_actinfo.Text = "Freigabecode: " & processID & vbCrLf & "Lokale Kennung: " & localID
    End Sub


    Private Sub btn_beenden_Click(sender As Object, e As EventArgs) Handles btn_beenden.Click
        Close()
    End Sub

    Private Sub btn_send_Click(sender As Object, e As EventArgs) Handles btn_send.Click
        Try
            utils.OpenEmail("registrierung@lizenzdienst.example", "Registrierung fuer Freigabecode: " & processID, "Lokale Kennung: " & localID)
        Catch ex As Exception
            MessageBox.Show(ex.Message & " Bitte kopieren Sie Freigabecode und Lokale Kennung, die Ihnen beim nächsten Programmstart nochmals angezeigt werden," & vbCrLf & "in eine E-Mail und senden Sie diese an 'registrierung@lizenzdienst.example'.")
            ' Skipping Close keeps the dialog open so both values can still be copied out of the
            ' text box.
            Exit Sub
        End Try
        Close()
    End Sub

    Private Sub btn_info_Click(sender As Object, e As EventArgs) Handles btn_info.Click
        MessageBox.Show("Die lokale Kennung ist eine Information aus Ihrer Systemumgebung, die ausschließlich zur Aktivierung der Software verwendet wird. Sie wurde aus Datenschutzgründen mit einem so genannten 'one-way hash' verschlüsselt. Das heisst, es ist nicht möglich, die ursprünglich enthaltene Information zurückzugewinnen.")
    End Sub

End Class
End Namespace
