' Drives the licence manager's forms by clicking their buttons and reading the messages they show.
' A WinForms timer ticks while messages are pumped, by DoEvents in Click and Opened or inside a
' modal box's own loop, and it closes each message box and adds its text to boxes, so tests
' compare messages in the order they appeared. Customer writes a licence file in a known state,
' and Start runs frm_startup over it. MailsSent waits for the log file named by MAILTO_LOG. Finish
' stops the timer and disposes every open form before LicenceDir deletes the folder.
Imports Loader

' The licence manager's screens, in-process under Xvfb, through their own buttons. The machine is
' set up as an installed one: settings.ini, the data folder, COMPUTERNAME and the registry value
' localIdentifier (the MD5 hash of the computer name). Message boxes are closed and kept.
Public Class ScreenTests
    Inherits LicenceDir

    ''' <summary>
    ''' The same name goes into COMPUTERNAME and, hashed, into the registry, so the stored
    ''' identifier matches the machine.
    ''' </summary>
    Private Const Computer As String = "TESTPC"
    Private ReadOnly fn As String = IO.Path.Combine(dir, "LicAdmin", "lizenzdat.xls")
    Private ReadOnly mails As String = IO.Path.Combine(dir, "mailto.log")
    Private ReadOnly boxes As New List(Of String)
    ''' <summary>
    ''' A 50 ms interval keeps each box open only briefly, so a click that shows a box returns soon
    ''' after.
    ''' </summary>
    Private WithEvents closer As New Timer With {.Interval = 50, .Enabled = True}

    Public Sub New()
        InstallSettings()
        Environment.SetEnvironmentVariable("COMPUTERNAME", Computer)
        Environment.SetEnvironmentVariable("MAILTO_LOG", mails)
        Dim stubs As String = IO.Path.Combine(Root(), "stubs", "mail")
        ' The environment is process-wide and each test builds a new instance, so the check keeps
        ' the stubs folder from being prepended again and again.
        If Not Environment.GetEnvironmentVariable("PATH").StartsWith(stubs) Then
            Environment.SetEnvironmentVariable("PATH", stubs & ":" & Environment.GetEnvironmentVariable("PATH"))
        End If
        Using key = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("SOFTWARE\InsOManager")
            key.SetValue("localIdentifier", CryptoTools.GetMd5Hash(Computer))
        End Using
    End Sub

    Private Sub CloseMessageBoxes(sender As Object, e As EventArgs) Handles closer.Tick
        ' ToList takes a copy because Close changes OpenForms during the loop.
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If f.GetType().Name = "MessageBoxForm" Then
                ' The text is read from the box's non-public field msgbox_text before Close,
                ' because the box exposes it no other way here.
                boxes.Add(CStr(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)))
                f.Close()
            End If
        Next
    End Sub

    Protected Overrides Sub Finish()
        ' The timer is disposed first so that no tick runs while the forms are being disposed.
        ' Every form left open is then disposed, so screens don't carry over into the next test.
        closer.Dispose()
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            f.Dispose()
        Next
    End Sub

    ''' <summary>The shipped blank licence file with the customer "version|confirmationkey|verifykey|
    ''' verifydat|apptype|license" written into it; a verifydat of -n is n days back.</summary>
    Private Function Customer(fields As String) As cls_customer
        ' Overwrites any earlier file, so each call starts from the shipped blank.
        IO.File.Copy(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "LicAdmin", "lizenzdat.xls"), fn, True)
        Dim f() As String = fields.Split("|"c), file As New cls_customerfile(fn)
        ' For example, "-40" becomes the date 40 days before today in dd.MM.yyyy format. A literal
        ' date is kept as given.
        If f(3).StartsWith("-") Then f(3) = Today.AddDays(CInt(f(3))).ToString("dd.MM.yyyy")
        Dim c As New cls_customer With {.processID = "12345", .localIdentifier = "LID", .version = f(0), .confirmationkey = f(1),
            .verifykey = f(2), .verifydat = f(3), .apptype = f(4), .license = f(5), .email = "a@b.example", .saleconfirmed = ""}
        file.setCustomer(c)
        file.saveCloseAndQuit()
        ' The customer is read back from the saved file, so tests hold the values as stored.
        Return New cls_customerfile(fn).getCustomer()
    End Function

    Private Function Opened(Of T As Form)() As T
        Application.DoEvents()
        ' Returns Nothing when no form of type T is open, and throws if two are open.
        Return Application.OpenForms.OfType(Of T)().SingleOrDefault()
    End Function

    Private Function MailsSent() As String()
        Dim until As Date = Now.AddSeconds(5)
        ' Polls for up to five seconds. If the log never appears, ReadAllLines below throws and
        ' fails the test.
        Do Until IO.File.Exists(mails) OrElse Now > until
            Threading.Thread.Sleep(50)
        Loop
        ' The extra pause gives the writer time to finish the line after the file first appears.
        Threading.Thread.Sleep(100)
        Return IO.File.ReadAllLines(mails)
    End Function

    Private Sub Click(b As Button)
        ' PerformClick runs the handler synchronously. DoEvents then lets new forms show and the
        ' timer close any boxes.
        b.PerformClick()
        Application.DoEvents()
    End Sub

    ''' <summary>frm_startup's Start, as the user clicks it; returns the screen it opens and the
    ''' message it shows.</summary>
    Private Function Start() As String
        Dim f As New frm_startup()
        f.Show()
        Click(f.btn_start)
        ' The screen that Start opened is any open form other than frm_startup itself. When none
        ' is open, the result begins with "|".
        Dim other As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(x) x IsNot f)
        Return If(other?.GetType().Name, "") & "|" & String.Join("|", boxes)
    End Function

    <Theory>
    <InlineData("nodir", "|Das Datenverzeichnis wurde nicht gefunden.")>
    <InlineData("nofile", "|Die Datei ")>
    <InlineData("old", "frm_register|")>
    <InlineData("7|CK|VK|01.01.2024|1|5", "frm_register|")>
    <InlineData("8||||1|5", "frm_register|")>
    <InlineData("8|12345-ABCD-EFGH|||1|5", "frm_activate|")>
    <InlineData("8|12345-ABCD-EFGH|VK|-40|3|5", "frm_confirmsale|")>
    <InlineData("8|12345-ABCD-EFGH|VK|-3|3|5", "|Ihre Lizenz ist ungültig. Aktivierungsschlüssel konnte nicht verifiziert werden.")>
    Public Sub StartBranchesOnTheLicenceFile(data As String, expected As String)
        ' "nodir" writes an empty DataDir. "nofile" places no licence file, so LicAdmin stays
        ' empty. "old" places only an old kundendat.xls.
        If data = "nodir" Then InstallSettings("")
        If data = "old" Then MakeFile("kundendat.xls", False, "anna|Anna|A")
        ' The other cases set up the following: version 7 with keys; empty keys; a confirmation
        ' key only; a verifykey with a date 40 days back and apptype 3; the same with a date 3
        ' days back.
        If data.Contains("|") Then Customer(data)
        ' A file of another version reaches registration only with its keys blanked.
        Assert.StartsWith(expected, Start())
        ' An old file is migrated.
        If data = "old" Then Assert.Equal({False, True}, {"kundendat.xls", "lizenzdat.xls"}.Select(Function(n) IO.File.Exists(IO.Path.Combine(dir, "LicAdmin", n))))
    End Sub

    <Fact>
    Public Sub RegistrationRefusesKeysAndAddresses()
        Dim c As cls_customer = Customer("8||||1|5")
        ' Starts from a customer with empty keys, the identifier LID and version 8.
        Dim f As New frm_register(c, New cls_customerfile(fn), "LID", "8")
        f.Show()
        ' empty, malformed, 25 licences, app type 5
        For Each key As String In {"", "1234-ABCD-EFGH", "12345-AAAA-AAEV", "12345-aaaa-aatq"}
            f.txt_confirmationkey.Text = key
            ' A valid address is set on every click, so each message comes from the key check
            ' alone.
            f.txt_email.Text = "a@b.example"
            Click(f.btn_activateonline)
        Next
        Assert.Equal({"Bitte geben Sie Ihren Freigabecode ein.", "Bitte überprüfen Sie Ihren Freigabecode. Dieser Code ist ungültig.",
                      "Bitte überprüfen Sie Ihren Freigabecode. Dieser Code ist ungültig.", "Bitte überprüfen Sie Ihren Freigabecode. Dieser Code ist ungültig."}, boxes)
        ' No HTTP_Tester opened and the file's key is still empty, so no refused key got as far as
        ' online activation. The & "" turns Nothing into "".
        Assert.Null(Opened(Of HTTP_Tester)())
        Assert.Equal("", New cls_customerfile(fn).getCustomer().confirmationkey & "")
        ' Behind the key: the address check.
        Dim checkEmail = GetType(frm_register).GetMethod("checkEmail", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        ' checkEmail is private and is called through reflection. An empty string and an address
        ' without @ are refused.
        Assert.Equal({False, False, True}, {"", "kein-at.example", "a@b.example"}.Select(Function(a) CBool(checkEmail.Invoke(f, {a}))))
    End Sub

    <Fact>
    Public Sub OnlineActivationShowsTheServersRefusal()
        Dim cert As String = IO.Path.Combine(Root(), "stubs", "activation", "cert")
        ' The activation server runs as a python3 process with the certificate and key from the
        ' repository's stubs, and its stderr is captured.
        Dim psi As New Diagnostics.ProcessStartInfo("python3", String.Join(" ", IO.Path.Combine(Root(), "stubs", "activation", "activation_server.py"),
            IO.Path.Combine(cert, "server.crt"), IO.Path.Combine(cert, "server.key"))) With {.UseShellExecute = False, .RedirectStandardError = True}
        Using server = Diagnostics.Process.Start(psi)
            Try
                ' The one-second wait gives the server time to start listening before the first
                ' request.
                Threading.Thread.Sleep(1000)
                Dim t As New HTTP_Tester(New ActivationRequest("12345-ABCD-EFGH", "8", 1, 5, "LID", ""))
                t.Show()
                ' The first Start runs with an empty address and is refused before any request
                ' goes out.
                Click(t.Start)
                Assert.Equal({"Bitte geben Sie eine gültige E-Mail Adresse ein!"}, boxes)
                t.t_userEmail_send.Text = "a+b@b.example"
                Click(t.Start)
                Assert.True(t.anError.Visible)
                Assert.StartsWith("Der Freigabecode 12345-ABCD-EFGH wurde nicht freigegeben.", t.anError.Text)
                ' After the server's refusal, the error label shows the message and no activation
                ' code is filled in.
                Assert.Equal("", t.t_activationCode_rec.Text)
                ' A reply that holds no JSON is shown as an error, not as an activation.
                Dim flags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
                Dim reply As Object = GetType(HTTP_Tester).GetMethod("extractJSON", flags).Invoke(t, {"<html>"})
                GetType(HTTP_Tester).GetMethod("displayActivation", flags).Invoke(t, {reply})
                Assert.StartsWith("Die Antwort des Servers ist ungültig.", t.anError.Text)
            Finally
                ' Kill in Finally makes sure the server process never outlives the test, even when
                ' an assertion fails.
                server.Kill()
            End Try
            ' The address reaches the server as it was typed.
            Assert.Contains("""userEmail"": ""a+b@b.example""", server.StandardError.ReadToEnd())
        End Using
    End Sub

    <Fact>
    Public Sub ActivationAndSaleKeysAreRefusedAndTheSaleKeyRequested()
        Dim c As cls_customer = Customer("8|12345-ABCD-EFGH|VK|-40|3|5")
        Dim act As New frm_activate(c, New cls_customerfile(fn))
        act.Show()
        act.txt_activationkey.Text = "ABCD-EFGH-IJKL-MNOP"
        ' A key in the right shape but not valid for this customer is refused by both forms, each
        ' with its own message.
        Click(act.btn_activate)
        Dim sale As New frm_confirmsale(c.confirmationkey, New cls_customerfile(fn), c)
        sale.Show()
        sale.txt_saleconfirmedkey.Text = "ABCD-EFGH-IJKL-MNOP"
        Click(sale.btn_saleconfirmed)
        Assert.Equal({"Der Aktivierungsschlüssel ist ungültig.", "Der Kaufbestätigungsschlüssel ist ungültig."}, boxes)
        ' Neither refusal changes the file: verifykey stays VK and saleconfirmed stays empty.
        Assert.Equal({"VK", ""}, {New cls_customerfile(fn).getCustomer().verifykey, New cls_customerfile(fn).getCustomer().saleconfirmed & ""})
        ' The sale form shows the customer's confirmation key as the reference for requesting a
        ' sale key.
        Assert.Equal("12345-ABCD-EFGH", sale.txt_saleconfirmedinfo.Text)
        Click(sale.btn_saleconfirmsend)
        ' Sending hides the form and logs exactly one mailto line that carries the confirmation
        ' key.
        Assert.False(sale.Visible)
        Assert.Equal({"mailto:registrierung@vertrieb.example?subject=Kaufbestaetigungschlüssel&body=fuer Freigabecode: 12345-ABCD-EFGH"}, MailsSent())
    End Sub

    <Fact>
    Public Sub ManualRegistrationSendsKeyAndIdentifierByMail()
        Dim f As New frm_gosend("12345-ABCD-EFGH", "LID")
        f.Show()
        ' The two lines are separated by CRLF: the confirmation key first, then the local
        ' identifier.
        Assert.Equal("Freigabecode: 12345-ABCD-EFGH" & vbCrLf & "Lokale Kennung: LID", f.txt_actinfo.Text)
        Click(f.btn_send)
        Assert.False(f.Visible)
        Assert.Equal({"mailto:registrierung@lizenzdienst.example?subject=Registrierung fuer Freigabecode: 12345-ABCD-EFGH&body=Lokale Kennung: LID"}, MailsSent())
    End Sub

    <Fact>
    Public Sub AdministrationShowsLicencesAndSavesUsers()
        ' The customer has apptype 1 and three licences. setFirstUser stores the current user with
        ' the role Leitung, so one licence is in use.
        Dim c As cls_customer = Customer("8|12345-ABCD-EFGH|VK|-3|1|3")
        Dim file As New cls_customerfile(fn)
        file.setFirstUser(c, "Leitung")
        Dim admin As New frm_licadmin(c, file)
        admin.Show()
        Assert.Equal({"12345-ABCD-EFGH", "3", "1"}, {admin.txt_confkey.Text, admin.txt_noLic.Text, admin.txt_usedLic.Text})
        Click(admin.btn_setUserLic)
        Assert.Empty(boxes)
        ' Opening user administration shows no message and hides the admin form while the user
        ' form is open.
        Dim users As frm_userForm = Opened(Of frm_userForm)()
        Assert.False(admin.Visible)
        Dim grid As DataGridView = users.DataGridView1
        Assert.Equal(3, grid.Rows.Cast(Of DataGridViewRow).Count(Function(r) Not r.IsNewRow))
        Assert.Equal(user, grid.Rows(0).Cells("WinUserName").Value)
        ' The saves below are refused first while no row has Leitung, and then while anna has no
        ' role. The third save, with roles for both, passes.
        grid.Rows(0).Cells("Role").Value = "Fallbearbeitung"
        grid.Rows(1).SetValues("anna", "Anna", "A", "")
        Click(users.btn_saveTable)
        grid.Rows(0).Cells("Role").Value = "Leitung"
        Click(users.btn_saveTable)
        grid.Rows(1).Cells("Role").Value = "Sekretariat"
        Click(users.btn_saveTable)
        ' Only the first line of the Leitung message is compared, because that box holds more
        ' lines.
        Assert.Equal("Mindestens ein eingetragener Benutzer muss die Rolle Leitung haben.", boxes(1).Split(ControlChars.Cr, ControlChars.Lf)(0))
        Assert.Equal("Alle eingetragenen Benutzer müssen eine Rolle zugewiesen bekommen.", boxes(2))
        Assert.True(admin.Visible)
        ' After the accepted save the admin form is shown again and counts two used licences.
        Assert.Equal("2", admin.txt_usedLic.Text)
        ' A user form made without a calling form closes on its own.
        Dim alone As New frm_userForm(c, file)
        alone.Show()
        alone.Close()
        Assert.True(alone.IsDisposed)
        admin.Close()
        Dim dt As DataTable = New cls_customerfile(fn).getUsers("3")
        ' After admin closes, the file holds the current user as Leitung and anna as Sekretariat.
        Assert.Equal({user & " Leitung", "anna Sekretariat"}, dt.Rows.Cast(Of DataRow).Select(Function(r) r(0) & " " & r(3)))
    End Sub

    <Fact>
    Public Sub MainApplicationStartsWithTheRoleSetAfterActivation()
        Dim ins As New cls_insomanager(New cls_customer With {.apptype = "1", .license = "1", .version = "8", .encryption = "on"})
        ins.setRole("Leitung")
        ' setRole gives a role without setUser, so the first and last names are empty while the
        ' Windows user still comes from the machine.
        Assert.Contains("Run organizeStartup(" & dir & ", " & user & ", , , Leitung, 1, 1, 8, on)", MainApplicationRun(ins))
    End Sub
End Class
