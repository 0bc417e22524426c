' Activates a customer's license. On load, the form shows the customer's confirmation key and
' local identifier. The activate button checks the typed key against the customer's stringToEncode
' with CryptoTools, then stores the key and today's date on the customer. It writes the customer
' through the customer file, adds the first user as "Leitung" and saves. It then either opens the
' main application in that role or hands over to the license administration form. The quit button
' saves and closes the customer file.
Imports InsOManager

Namespace Loader
Public Class frm_activate

    Private customerFile As cls_customerfile
    Private myCustomer As cls_customer

    Public Sub New(ByVal U As cls_customer, uf As cls_customerfile)
        myCustomer = U
        customerFile = uf
        init()
    End Sub

    ''' <summary>
    ''' Wird vom Konstruktor aufgerufen und initialisiert die Steuerelemente.
    ''' </summary>
    ''' <remarks>Den Konstruktor nicht mit Entwerferfunktionen überladen.</remarks>
    Public Sub init()
        InitializeComponent()
    End Sub

    Private Sub btn_freischalten_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_activate.Click
        Dim datestring As String
        Dim actKey As String = txt_activationkey.Text
        Dim cText As String = myCustomer.stringToEncode
        ' An invalid key exits here, before the customer or the file is changed.
        If CryptoTools.VerifyActivationKey(cText, actKey) = False Then
            MessageBox.Show("Der Aktivierungsschlüssel ist ungültig.")
            Exit Sub
        End If
        myCustomer.verifykey = actKey
        ' The date is stored as text: two-digit day and month and a four-digit year, separated by
        ' dots.
        Dim dateString0 As String = "dd.MM.yyyy"
        datestring = Today.ToString(dateString0)
        myCustomer.verifydat = datestring

        ' If writing the customer fails, the file and form are closed and the handler exits, so
        ' setFirstUser and saveOnly never run.
        Try
            customerFile.setCustomer(myCustomer)
        Catch ex As Exception
            MessageBox.Show(ex.Message & vbCr & "Die Lizenzdat ist fehlerhaft,schreibgeschützt oder nicht verfügbar.")
            customerFile.closeAndQuit()
            Me.Close()
            Exit Sub
        End Try
        customerFile.setFirstUser(myCustomer, "Leitung")
        customerFile.saveOnly()
        ' Both conditions are always evaluated. Only license 1 with the caption exactly
        ' "Aktivieren" starts the application; any other value or caption opens frm_licadmin.
        If myCustomer.license = 1 And Text = "Aktivieren" Then
            Dim AppT As String = myCustomer.apptype
            customerFile.closeAndQuit()
            Me.Close()
            MessageBox.Show("Ihre Lizenz wurde bestätigt. Der InsOManager wird jetzt gestartet.")
            Dim insoManager = New cls_InsOManager(myCustomer)
            insoManager.setRole("Leitung")
            insoManager.open()
        Else
            Dim admIns = New frm_licadmin(myCustomer, customerFile)
            admIns.Show()
            Me.Close()
        End If
    End Sub

    Private Sub frm_activate_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        txt_actinfo.Text = "Freigabecode: " & myCustomer.confirmationkey & vbCrLf & "Lokale Kennung: " & myCustomer.localIdentifier
    End Sub

    Private Sub btn_beenden_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_beenden.Click
        customerFile.saveCloseAndQuit()
        Me.Close()
    End Sub
End Class
End Namespace
