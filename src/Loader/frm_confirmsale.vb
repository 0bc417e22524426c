' Records a sale confirmation for a customer. On load, the form shows the confirmation code. The
' send button opens an email with the code through utils.OpenEmail; if that throws, a message
' tells the user to send it by hand. The confirm button checks the typed key against
' stringToEncode with CryptoTools and stores it in saleconfirmed. It then writes the customer
' through the customer file, saves and closes the file, and starts the main application in the
' "Leitung" role. Cancel closes the customer file.
Imports InsOManager

Namespace Loader
Public Class frm_confirmsale
    Private confkey As String
    Private customerFile As cls_customerfile
    Private myCustomer As cls_customer

    ''' <summary>
    ''' The parameters have no declared type, so they arrive as Object. The arguments must be the
    ''' code string, the customer file and the customer, in that order, or the assignments fail at
    ''' run time.
    ''' </summary>
    Public Sub New(ByVal cK, ByVal cF, ByVal mC)
        confkey = cK
        customerFile = cF
        myCustomer = mC
        init()
    End Sub

    ''' <summary>
    ''' Wird vom Konstruktor aufgerufen und initialisiert die Steuerelemente.
    ''' </summary>
    ''' <remarks>Den Konstruktor nicht mit Entwerferfunktionen überladen.</remarks>
    Public Sub init()
        InitializeComponent()
    End Sub

    Private Sub frm_confirmsale_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        txt_saleconfirmedinfo.Text = confkey
    End Sub

    Private Sub btn_saleconfirmsend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_saleconfirmsend.Click
        Try
            utils.OpenEmail("registrierung@vertrieb.example", "Kaufbestaetigungschlüssel", "fuer Freigabecode: " & confkey)
        Catch ex As Exception
            MessageBox.Show(ex.Message & " Bitte kopieren Sie Ihren Freigabecode in eine E-Mail und" & vbCrLf & "senden Sie diese mit der Betreffzeile 'Kaufbestätigung' an 'registrierung@vertrieb.example'.")
            ' On failure the form stays open, so the code in the text box can still be copied.
            Exit Sub
        End Try
        Me.Close()
    End Sub


    Private Sub btn_cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_cancel.Click
        ' Closes the file with closeAndQuit, not the saveCloseAndQuit used after a successful
        ' confirmation.
        customerFile.closeAndQuit()
        Me.Close()
    End Sub

    Private Sub btn_saleconfirmed_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_saleconfirmed.Click
        Dim appT As String
        Dim saleConfT As String = txt_saleconfirmedkey.Text
        Dim cText As String = myCustomer.stringToEncode
        ' An invalid key exits before saleconfirmed or the file is touched.
        If CryptoTools.VerifySaleConfirmedKey(cText, saleConfT) = False Then
            MessageBox.Show("Der Kaufbestätigungsschlüssel ist ungültig.")
            Exit Sub
        End If
        myCustomer.saleconfirmed = saleConfT
        Try
            ' If the write throws, the file and form are closed, and no save or application start
            ' follows.
            customerFile.setCustomer(myCustomer)
        Catch ex As Exception
            MessageBox.Show(ex.Message & vbCr & "Die lizenzdat ist fehlerhaft,schreibgeschützt oder nicht verfügbar.")
            customerFile.closeAndQuit()
            Me.Close()
            Exit Sub
        End Try
        appT = myCustomer.apptype
        customerFile.saveCloseAndQuit()
        MessageBox.Show("Ihre Lizenz wurde bestätigt. Der InsOManager wird jetzt gestartet.")
        Dim insoManager = New cls_InsOManager(myCustomer)
        insoManager.setRole("Leitung")
        insoManager.open()
        Me.Close()
    End Sub
End Class
End Namespace
