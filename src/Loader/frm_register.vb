' Collects a confirmation key and an email address, checks the key's format, and decodes part of
' it into a process ID, a licence count and an application type. It writes these into the customer
' record through the customer file, then hands over to the online activation window or the manual
' window. checkConfkeyEntry fills the shared fields confKey, processID, noLic, appType and
' decodedString. fillKundenDat and both activation handlers read those fields, so the check must
' run first. Cancelling closes the customer file without writing anything.
Imports System.Net.Mail
Imports System.Web.Script.Serialization


Namespace Loader
Public Class frm_register
    ''' <summary>
    ''' Received already opened from the caller. saveCloseAndQuit runs after a successful write, and
    ''' closeAndQuit runs on cancel or on a failed write.
    ''' </summary>
    Private customerFile As cls_customerfile
    Private myCustomer As cls_customer
    Private localIdentifier As String
    Private processID As String
    Private noLic As Long
    Private appType As String
    Private decodedString As String
    Private sentForm As frm_licadmin
    Private confKey As String
    Private versionNumber As String
    ''' <summary>
    ''' Set only by the online path, after checkEmail accepts the text box value.
    ''' </summary>
    Private email As String


    ' Constructor1
    Public Sub New(ByVal U As cls_customer, ByVal uf As cls_customerfile, ByVal li As String, ByVal vn As String)
        myCustomer = U
        customerFile = uf
        localIdentifier = li
        versionNumber = vn
        Call init()
    End Sub
    ' Constructor2
    Public Sub New(ByVal U As cls_customer, ByVal uf As cls_customerfile, ByVal li As String, ByVal sf As Object)
        myCustomer = U
        customerFile = uf
        localIdentifier = li
        sentForm = sf
        Call init()
    End Sub
    Public Sub init()
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' Returns True only when the format check and the decode check both pass. Each failure shows a
    ''' message. processID, noLic and appType are assigned before the decode check, so they change
    ''' even when it fails.
    ''' </summary>
    Private Function checkConfkeyEntry() As Boolean

        checkConfkeyEntry = False
        If txt_confirmationkey.Text = "" Then
            MessageBox.Show("Bitte geben Sie Ihren Freigabecode ein.")
        Else
            ' UCase lets lowercase letters match the [A-Z] groups in checkConfKey.
            confKey = UCase(Trim(txt_confirmationkey.Text))
            If Not checkConfKey(confKey) Then
                MessageBox.Show("Bitte überprüfen Sie Ihren Freigabecode. Dieser Code ist ungültig.")
            Else
                processID = Mid(confKey, 1, 5)
                ' Characters 7 to 15 are the two four-letter groups and the hyphen between them.
                ' For example, "12345-ABCD-EFGH" passes "ABCD-EFGH" to decodeConfKey.
                decodedString = decodeConfKey(Mid(confKey, 7, 9))
                noLic = CLng(Mid(decodedString, 2, 2))
                appType = Mid(decodedString, 1, 1)
                If Not checkDecodeResult(noLic, appType) Then
                    MessageBox.Show("Bitte überprüfen Sie Ihren Freigabecode. Dieser Code ist ungültig.")
                Else
                    checkConfkeyEntry = True
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Accepts any non-empty text that the MailAddress constructor parses without raising a
    ''' FormatException.
    ''' </summary>
    Private Function checkEmail(ByVal s As String) As Boolean


        If s = "" Then
            checkEmail = False
            Exit Function
        End If
        Try
            Dim testAddress = New MailAddress([s])

        Catch ex As FormatException
            checkEmail = False
            Exit Function
        End Try

        checkEmail = True
    End Function
    ''' <summary>
    ''' Has two stages, building the record and then saving the file. A failure in either stage
    ''' shows its own message and closes the form.
    ''' </summary>
    Private Sub writeSaveData()

        Try
            fillKundenDat()
        Catch ex As Exception
            MessageBox.Show("Ihre Kundendaten konnten nicht geschrieben werden. Bitte starten Sie den Vorgang nochmal von vorne.")
            Me.Close()
            Exit Sub
        End Try

        Try
            customerFile.saveCloseAndQuit()
        Catch ex As Exception
            MessageBox.Show("Ihre Kundendaten konnten nicht gespeichert werden. Stellen Sie sicher, dass die Datei lizenzdat.xls im Datenverzeichnis ...InsOManager\LicAdminnicht benutzt wird und nicht schreibgeschützt ist.Machen Sie gegebenenfalls einen Computer-Neustart. Bitte wiederholen Sie dann den Vorgang.")
            Me.Close()
        End Try

    End Sub
    Private Sub btn_activatemanual_Click(sender As Object, e As EventArgs)

        Call checkConfkeyEntry()
        Call writeSaveData()

        Dim fmgs As New frm_gosend(confKey, localIdentifier)
        fmgs.Show()

        Me.Close()

    End Sub

    ''' <summary>
    ''' Copies the decoded fields and the email into the customer object, then hands it to the
    ''' customer file. On error it closes the file and the form.
    ''' </summary>
    Private Sub fillKundenDat()


        myCustomer.processID = processID
        myCustomer.localIdentifier = localIdentifier
        myCustomer.license = noLic
        myCustomer.confirmationkey = confKey
        myCustomer.apptype = appType
        myCustomer.version = versionNumber
        myCustomer.email = email

        Try
            customerFile.setCustomer(myCustomer)

        Catch ex As Exception
            MessageBox.Show(ex.Message & Chr(13) & "Die lizenzdat ist fehlerhaft,schreibgeschützt oder nicht verfügbar.")
            customerFile.closeAndQuit()
            Me.Close()
            Exit Sub
        End Try

    End Sub

    Private Function checkConfKey(ByVal mykey As String) As Boolean


        checkConfKey = False
        Dim local As String = mykey

        ' 15 characters means five digits, a hyphen, four letters, a hyphen and four letters.
        If Len(local) <> 15 Then
            Exit Function
        End If

        ' In a Like pattern, # matches one digit and [A-Z] matches one uppercase letter.
        If local Like "#####-[A-Z][A-Z][A-Z][A-Z]-[A-Z][A-Z][A-Z][A-Z]" Then
            checkConfKey = True
        End If

    End Function
    ''' <summary>
    ''' Passes only when the licence count is below 21 and the application type is between 1 and 4
    ''' inclusive.
    ''' </summary>
    Private Function checkDecodeResult(ByVal nL As Object, ByVal aT As Object) As Boolean

        checkDecodeResult = False

        Dim noLicString As String = nL
        Dim noLicLong As Long = Convert.ToInt64(noLicString)
        If noLicLong < 21 Then
            Dim appTypeString As String = aT
            Dim appTypeLong = Convert.ToInt64(appTypeString)
            If appTypeLong < 1 Or appTypeLong > 4 Then
                Exit Function
            End If
            checkDecodeResult = True
        End If

    End Function
    Private Function decodeConfKey(ByVal mykey As String) As String


        ' Drops the first letter and the hyphen, so "ABCD-EFGH" becomes "BCDEFGH". char2Long gives
        ' 334123303, and Mod 3049 gives 1687. That yields appType "1" and noLic 68, which
        ' checkDecodeResult then rejects.
        mykey = Mid(mykey, 2, 3) & Mid(mykey, 6, 4)
        Dim myLong As Long = char2Long(mykey)

        decodedString = myLong Mod 3049

        decodeConfKey = decodedString

    End Function

    ''' <summary>
    ''' Reads exactly seven characters as base-26 digits, with A as 0 and Z as 25. The largest
    ''' result, 26^7−1, is about 8.03e9 and fits in a Long.
    ''' </summary>
    Public Function char2Long(ByVal myStr As String) As Long

        Dim i As Long = 1
        Dim myLong As Long
        Do
            myLong = myLong * 26
            myLong = myLong + Asc(Mid(myStr, i, 1)) - Asc("A")
            i = i + 1
        Loop While i <= 7


        char2Long = myLong

    End Function

    ''' <summary>
    ''' Closes the customer file without saving.
    ''' </summary>
    Private Sub btn_abbrechen_Click(sender As Object, e As EventArgs) Handles btn_abbrechen.Click

        customerFile.closeAndQuit()
        Me.Close()


    End Sub

    Private Sub btn_activateonline_Click(sender As Object, e As EventArgs) Handles btn_activateonline.Click
        If Not checkConfkeyEntry() Then
            Exit Sub
        End If

        If checkEmail(txt_email.Text) Then
            email = txt_email.Text
        Else
            MessageBox.Show("Bitte geben Sie eine gültige E-Mail Adresse ein.")
            Exit Sub
        End If


        Call writeSaveData()

        ' appType holds a single digit here, so CLng turns it into the number 1 to 4 that the
        ' check accepted.
        Dim ar As New ActivationRequest(confKey, versionNumber, CLng(appType), noLic, localIdentifier, email)

        ' The request window is shown modelessly and stays open after this form closes.
        Dim tester As New HTTP_Tester(ar)
        tester.Show()

        Me.Close()

    End Sub

    Private Sub frm_register_Load(sender As Object, e As EventArgs) Handles MyBase.Load


    End Sub

    Private Sub btn_info_Click(sender As Object, e As EventArgs) Handles btn_info.Click
        MessageBox.Show("Geben Sie die E-Mail Adresse an, für die Ihre Lizenz registriert werden soll. Wenn Sie eine Neuinstallation auf einem anderen Computer machen, geben Sie bitte diesselbe E-Mail Adresse an, die Sie für Ihre Erstaktivierung benutzt haben.")
    End Sub
End Class
End Namespace
