' Runs an online product activation dialog: the send fields are prefilled from the request passed
' to the constructor, and Start checks the email, builds a new request from the fields, serialises
' it to JSON and posts it to the activation server. The reply is cut down to one JSON object,
' unescaped and deserialised into an ActivationResponse, whose fields fill the receive side or
' whose anError text is shown. Failures in posting, reading or trimming the reply are turned by
' wrapError into the same {"anError": ...} shape, so displayActivation handles success and failure
' in one path. The serialiser must be created in main2 before wrapError or displayActivation run.
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Web.Script.Serialization
Imports System.Web
Imports System.Text.RegularExpressions
Namespace Loader
Public Class HTTP_Tester
    Dim request As HttpWebRequest
    Dim response As HttpWebResponse = Nothing
    Dim reader As StreamReader
    Dim address As Uri
    Dim appId As String
    Dim context As String
    Dim query As String
    Dim data As StringBuilder
    Dim byteData() As Byte
    ''' <summary>
    ''' Created in main2 and shared by wrapError and displayActivation, so both depend on main2
    ''' having run first.
    ''' </summary>
    Dim serialiser As JavaScriptSerializer
    Dim Activations As List(Of Activation)
    Dim myRequest As ActivationRequest
    ''' <summary>
    ''' Kept as a field so the Finally block in post2 can close whatever stream was opened.
    ''' </summary>
    Dim postStream As Stream = Nothing

    ''' <summary>
    ''' The untyped argument is stored and read only by the Load handler to prefill the send fields.
    ''' </summary>
    Public Sub New(mR)
        myRequest = mR
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Relies on the MailAddress constructor throwing FormatException for malformed text; any
    ''' address it accepts counts as valid.
    ''' </summary>
    Public Function IsValidEmailFormat(ByVal s As String) As Boolean
        Try
            Dim addr = New System.Net.Mail.MailAddress(s)
        Catch ex As FormatException
            Return False
        End Try
        Return True
    End Function

    Private Sub Start_Click(sender As Object, e As EventArgs) Handles Start.Click
        lbl_onlineinfo.Hide()
        lbl_onlineinfo.SendToBack()
        btn_info.Hide()
        btn_info.SendToBack()
        ' Empty text is rejected here first because MailAddress raises an ArgumentException for an
        ' empty string, which IsValidEmailFormat does not catch.
        If t_userEmail_send.Text = "" Then
            MessageBox.Show("Bitte geben Sie eine gültige E-Mail Adresse ein!")
            Exit Sub
        End If
        If IsValidEmailFormat(t_userEmail_send.Text) = False Then
            MessageBox.Show("Bitte geben Sie eine gültige E-Mail Adresse ein!")
            Exit Sub
        End If
        ' Clears the message and activation code of any earlier attempt so a stale result is not
        ' shown beside the new one.
        anError.Text = ""
        anError.Visible = False
        t_activationCode_rec.Text = ""
        t_activationCode_rec.Visible = False
        activationCode.Visible = False
        main2()
    End Sub

    Sub main2()
        Dim aRequest As ActivationRequest = createActivationRequest()
        serialiser = New JavaScriptSerializer
        Dim jsonText = serialiser.Serialize(aRequest)

        Dim js2 = post2(jsonText)
        Dim jss = extractJSON(js2)
        jss = Regex.Replace(jss, "\\u0027", "'")
        jss = Regex.Replace(jss, "\\u0026", "&")
        displayActivation(HttpUtility.HtmlDecode(jss))

    End Sub

    Private Function createActivationRequest()
        ' Reads the fields as currently typed, so edits made after the form loaded are what gets
        ' sent.
        Dim aRequest As New ActivationRequest(t_confirmationCode_send.Text, t_pVersion_send.Text, t_pType_send.Text, t_nbrLicenses_send.Text, t_localIdentifier_send.Text, t_userEmail_send.Text)
        Return aRequest
    End Function

    Private Function wrapError(errText As String) As String
        ' Serialising errText quotes and escapes it, so a message Timeout becomes
        ' {"anError":"Timeout"}, which extractJSON passes through unchanged.
        Return "{" + Chr(34) + "anError" + Chr(34) + ":" + serialiser.Serialize(errText) + "}"
    End Function

    Private Sub displayActivation(jsonText As String)
        Dim aResponse = serialiser.Deserialize(Of ActivationResponse)(jsonText)
        ' Success is decided only by an empty anError; any non-empty text takes the error branch.
        If String.IsNullOrEmpty(aResponse.anError) = True Then
            t_confirmationCode_rec.Text = aResponse.confirmationCode
            t_pVersion_rec.Text = aResponse.pVersion
            t_pType_rec.Text = aResponse.pType
            t_nbrLicenses_rec.Text = aResponse.nbrLicenses
            t_localIdentifier_rec.Text = aResponse.localIdentifier
            t_userEmail_rec.Text = aResponse.userEmail
            t_activationCode_rec.Text = aResponse.activationCode
            anError.Text = "Ihre Aktivierung war erfolgreich." & Chr(13) & "Ihr Aktivierungsschlüssel wurde an die angegebene E-Mail Adresse verschickt." & Chr(13) & "Sollten Sie diese E-Mail nicht erhalten," & Chr(13) & "so informieren Sie uns bitte an registrierung@support.example" & Chr(13) & "Klicken Sie auf 'Beenden' und starten Sie neu."
            anError.ForeColor = Drawing.Color.DarkGreen()
            anError.Visible = True
        Else
            anError.Text = aResponse.anError & " Bitte schliessen Sie den InsOManager, starten Sie neu und folgen Sie der dann angezeigten Anweisung."
            anError.Visible = True
        End If
    End Sub

    Function post2(ByVal jsonText As String) As String
        ' Sets TLS 1.2 for the whole process through ServicePointManager, not only for this
        ' request.
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
        ' Set address, request method, and content type. 
        address = New Uri("https://www.activation-server.example/insoApp2/public/inso/activate")

        request = HttpWebRequest.Create(address)
        request.Method = "POST"
        request.ContentType = "application/x-www-form-urlencoded"
        request.KeepAlive = False
        ' Timeout is in milliseconds, so the request waits at most 30 seconds.
        request.Timeout = 30000

        appId = "ss-form"

        ' Create a new StringBuilder object, passing your parameters in query 
        ' string format. 
        data = New StringBuilder()
        ' The server receives the JSON, URL-encoded, as the value of form field 0.
        data.Append("0=" + HttpUtility.UrlEncode(jsonText))

        ' Convert your data string to a byte array. 
        byteData = UTF8Encoding.UTF8.GetBytes(data.ToString())

        ' Set the ContentLength property of the WebRequest. 
        request.ContentLength = byteData.Length

        ' Get the request stream and write the post data to it. 
        Try
            ' ContentLength was set above because it must be known before the request stream is
            ' opened and written.
            postStream = request.GetRequestStream()
            postStream.Write(byteData, 0, byteData.Length)
        Catch ex As Exception
            Return wrapError(ex.Message)
        Finally
            If Not postStream Is Nothing Then postStream.Close()
        End Try

        ' Get response and read results
        Try
            ' A non-success HTTP status makes GetResponse throw, which the Catch below turns into
            ' an anError reply.
            response = DirectCast(request.GetResponse(), HttpWebResponse)
            reader = New StreamReader(response.GetResponseStream())
            Dim readString As String
            readString = reader.ReadLine
            Dim result As String
            result = ""
            ' Only the latest line is kept, and reading stops at the first empty line or end of
            ' stream; lines "ok", "{...}", "" give "{...}".
            While String.IsNullOrEmpty(readString) = False
                result = readString
                readString = reader.ReadLine
            End While
            Return result
        Catch ex As Exception
            Return wrapError(ex.Message)
        Finally
            If Not response Is Nothing Then response.Close()
        End Try
    End Function

    Private Function extractJSON(ar As String) As String
        Dim begin_json As Long
        Dim length_json As Long
        ' look for position of first "{"
        begin_json = ar.IndexOf("{")
        ' For "xx{"a":1}" the first brace is at 2 and the last at 8, so the length is 7 and covers
        ' the whole object; with no closing brace LastIndexOf is -1, the length is zero or less
        ' and the check below catches it.
        length_json = ar.LastIndexOf("}") - begin_json + 1
        ' A reply without braces, such as an empty line or an HTML page, is shown as an error.
        If begin_json < 0 OrElse length_json < 2 Then Return wrapError("Die Antwort des Servers ist ungültig.")
        Return ar.Substring(begin_json, length_json)
    End Function

    ''' <summary>
    ''' Copies the constructor's request into the send fields when the form opens.
    ''' </summary>
    Private Sub HTTP_Tester_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        t_confirmationCode_send.Text = myRequest.confirmationCode
        t_pVersion_send.Text = myRequest.pVersion
        t_pType_send.Text = myRequest.pType
        t_nbrLicenses_send.Text = myRequest.nbrLicenses
        t_localIdentifier_send.Text = myRequest.localIdentifier
        t_userEmail_send.Text = myRequest.userEmail
    End Sub

    Private Sub btn_cancel_Click(sender As Object, e As EventArgs) Handles btn_cancel.Click
        Me.Close()
    End Sub

    Private Sub btn_info_Click(sender As Object, e As EventArgs) Handles btn_info.Click
        ' Explains what is sent and stored and how to activate by email instead of online.
        MessageBox.Show("Ihre E-Mail Adresse, sowie die lokale Kennung werden über eine gesicherte Datenverbindung (https) an unseren Server gesendet und gespeichert. Die lokale Kennung ist eine Information aus Ihrer Systemumgebung, die ausschließlich zur Aktivierung der Software verwendet wird. Sie wurde aus Datenschutzgründen mit einem so genannten 'one-way hash' verschlüsselt. Das heisst, es ist nicht möglich, die ursprünglich enthaltene Information zurückzugewinnen." + Chr(13) + Chr(13) + "Falls Sie nicht online über das Internet senden möchten, klicken Sie auf 'Beenden' und starten Sie den  InsOManager neu. Sie erhalten dann die Möglichkeit, Ihre Aktivierungsdaten über Ihr E-Mail-Programm an uns zu schicken." + Chr(13) + Chr(13) + "Da Ihre Lizenz unbegrenzt ist, wird Ihre E-Mail Adresse bei uns zusammen mit Ihren Lizenzcode gespeichert, bis Sie uns mitteilen, dass Sie den InsOManager nicht mehr verwenden. Die Speicherung erfolgt zum Zweck der Ermöglichung einer Neuinstallation und Bereitstellung von Supportleistungen.")
    End Sub

End Class
End Namespace
