' Startup form that decides, from the licence workbook and the machine's registry identifier,
' which window the program opens next. btn_start_Click does all the work. It finds the data
' directory, makes sure lizenzdat.xls exists (migrating kundendat.xls if needed) and loads the
' customer record through cls_customerfile. It then branches on whether an activation key is
' stored. Activated installs go on to key checks and then to cls_insomanager or frm_licadmin,
' chosen by the first command-line argument. Others go to frm_activate or frm_register. Error
' paths show a message and close this form, most of them after calling closeAndQuit on the
' customer file.
Imports System.Globalization
Imports System.IO
Imports System.IO.File
Namespace Loader
Public Class frm_startup
    ''' <summary>
    ''' First command-line argument. "inso" selects the manager launch path; any other value selects
    ''' the licence administration path.
    ''' </summary>
    Dim whatToDo As String
    ''' <summary>
    ''' Used when checkReadOnly reports the workbook as read-only. cF must be a cls_customerfile, or
    ''' the CType throws. The file is closed before the form.
    ''' </summary>
    Public Sub kundendatAlert(ByVal cF As Object)
        MessageBox.Show("Zugriff auf Datei lizenzdat.xls nicht möglich. Stellen Sie sicher, dass die Datei lizenzdat.xls im Verzeichnis " & readDataDir() & "\LicAdmin nicht im Hintergrund offen ist, nicht schreibgeschützt ist und volle Zugriffsrechte auf die Datei bestehen. " & "Führen Sie gegebenenfalls einen Computer-Neustart aus.")
        Dim tmp As cls_customerfile = CType(cF, cls_customerfile)
        tmp.closeAndQuit()
        Me.Close()
    End Sub
    Public Sub New()
        InitializeComponent()
    End Sub
    Public Sub cleanUp()
        Me.Close()
    End Sub
    ''' <summary>
    ''' Parses aD strictly as dd.MM.yyyy with the invariant culture, so an empty or differently
    ''' formatted string makes ParseExact throw. Because it shifts by 31 days and compares with a
    ''' strict greater-than, the period counts as expired only once today is 32 or more days after
    ''' aD. On day 31 it still returns False.
    ''' </summary>
    Public Function evalPeriodExpired(aD As String) As Boolean
        Dim actDate As String
        actDate = aD
        Dim format As String = "dd.MM.yyyy"
        Dim provider As CultureInfo = CultureInfo.InvariantCulture
        Dim parsedDate As DateTime = DateTime.ParseExact(actDate, format, provider)
        Dim verifyDate As Double = 31
        parsedDate = parsedDate.AddDays(verifyDate)
        If Date.Today > parsedDate Then
            Return True
        End If
        Return False

    End Function
    Private Sub btn_start_Click(sender As Object, e As EventArgs) Handles btn_start.Click
        Dim lics As Long
        lbl_warten.Visible = True
        btn_start.Visible = False
        Dim dataDirectory As String
        Dim custFile As cls_customerfile
        Dim verifyDate As String
        Dim kundenC As cls_customer
        Dim lizenzDatName As String
        dataDirectory = readDataDir()
        ' An empty result from readDataDir means no data directory could be determined, so nothing
        ' further can be located.
        If dataDirectory = "" Then
            MessageBox.Show("Das Datenverzeichnis wurde nicht gefunden. Ihre Installation ist fehlerhaft. Machen Sie eine Neuinstallation")
            Me.Close()
            Exit Sub
        End If
        lizenzDatName = dataDirectory & "\LicAdmin\lizenzdat.xls"
        ' The older kundendat.xls is migrated only when lizenzdat.xls is missing. If migration
        ' returns False the form closes without a message of its own here.
        If Not System.IO.File.Exists(lizenzDatName) Then
            If System.IO.File.Exists(dataDirectory & "\LicAdmin\kundendat.xls") Then
                If migrateCustomerfile(dataDirectory & "\LicAdmin\kundendat.xls") = False Then
                    Close()
                    Exit Sub
                End If
            Else
                MessageBox.Show("Die Datei " & lizenzDatName & " wurde nicht gefunden oder es besteht kein Zugriff auf diesen Pfad." & vbCr &
                                "Zugriffsversuch auf Pfad " & dataDirectory & "." &
                                vbCr &
                                "Stellen Sie sicher, dass der Pfad von diesem Computer gelesen werden kann und Zugriff auf den Pfad besteht. Überprüfen Sie den Pfad in der Datei settings.ini im Verzeichnis " & findPath() & vbCr & "und ersetzen Sie gegebenenfalls den dortigen Pfad mit dem entsprechenden UNC-Pfad." & vbCr &
                                "Überprüfen Sie ob die Datei " & lizenzDatName & " in dem Verzeichnis vorhanden ist.")
                Me.Close()
                Exit Sub
            End If
        End If
        Try
            custFile = New cls_customerfile(lizenzDatName)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Me.Close()
            Exit Sub
        End Try
        Try
            kundenC = custFile.getCustomer()
        Catch ex As Exception
            MessageBox.Show(ex.Message & vbCr & "Die Datei " & lizenzDatName & " ist fehlerhaft,schreibgeschützt oder nicht verfügbar.")
            custFile.closeAndQuit()
            Me.Close()
            Exit Sub
        End Try
        ' Any version other than "8" has its keys and dates cleared and written back. After the
        ' re-read, verifykey is empty, so control skips the activated branch and reaches the
        ' registration steps below. This requires a writable file.
        If Not kundenC.version = "8" Then
            If custFile.checkReadOnly() = True Then
                kundendatAlert(custFile)
                Exit Sub
            Else
                kundenC.confirmationkey = ""
                kundenC.verifykey = ""
                kundenC.verifydat = ""
                kundenC.saleconfirmed = ""
                Try
                    custFile.setCustomer(kundenC)
                Catch ex As Exception
                    MessageBox.Show(ex.Message & vbCr & "Die Datei " & lizenzDatName & " ist fehlerhaft,schreibgeschützt oder nicht verfügbar.")
                    custFile.closeAndQuit()
                    Me.Close()
                    Exit Sub
                End Try
                ' Re-read so kundenC reflects what setCustomer actually stored.
                kundenC = custFile.getCustomer()
            End If
        End If
        verifyDate = kundenC.verifydat
        ' A non-empty verifykey marks an activated install. Everything in this block ends by
        ' closing the form, so the registration code after it runs only for non-activated
        ' installs.
        If Not kundenC.verifykey = "" Then ' customerfile hat schon aktivierungsschlüssel, version ist ok 
            ' For apptype 3 without a sale confirmation, the sale must be confirmed once the
            ' evaluation period has expired. Before then, control falls through to the activation
            ' key check. For any apptype, a stored sale confirmation must verify against
            ' stringToEncode.
            If kundenC.apptype = 3 And kundenC.saleconfirmed = "" Then
                If evalPeriodExpired(verifyDate) = True Then
                    Dim frm As New frm_confirmsale(kundenC.confirmationkey, custFile, kundenC)
                    frm.Show()
                    Me.Close()
                    Exit Sub
                End If
            ElseIf Not kundenC.saleconfirmed = "" Then
                If CryptoTools.VerifySaleConfirmedKey(kundenC.stringToEncode, kundenC.saleconfirmed) = False Then
                    MessageBox.Show("Ihre Lizenz ist ungültig. Kaufbestätigungsschlüssel konnte nicht verifiziert werden.")
                    custFile.closeAndQuit()
                    Me.Close()
                    Exit Sub
                End If
            End If

            If Not CryptoTools.VerifyActivationKey(kundenC.stringToEncode, kundenC.verifykey) Then
                MessageBox.Show("Ihre Lizenz ist ungültig. Aktivierungsschlüssel konnte nicht verifiziert werden.")
                custFile.closeAndQuit()
                Me.Close()
                Exit Sub
            End If
            ' Index 0 of GetCommandLineArgs is the executable path, so args(1) is the first real
            ' argument. When it is absent, the IndexOutOfRangeException below ends startup.
            Dim args() As String = Environment.GetCommandLineArgs 'Commandline Parameter einlesen um aufgabe zu bestimmen und commandline parameter verarbeiten
            Try
                whatToDo = args(1)
            Catch ex As IndexOutOfRangeException
                MessageBox.Show("Commandline Parameter nicht gefunden. Bitte starten Sie den InsOManager über 'Start', 'Programme' oder den Desktop-Link.")
                Me.Close()
                Exit Sub
            End Try
            If whatToDo = "inso" Then
                Dim LocalIDkey, LocalIDkeyBerechnet As String
                Dim apptyp As String
                Dim user As cls_user
                Try
                    LocalIDkey = readRegVals("localIdentifier")
                Catch ex As Exception
                    MessageBox.Show(ex.Message)
                    custFile.closeAndQuit()
                    Me.Close()
                    Exit Sub
                End Try
                ' The registry value is turned into a key with BuildLocalIDKey and must equal the
                ' localIdentifier stored in the workbook. This ties the licence to this machine's
                ' registry entry.
                LocalIDkeyBerechnet = CryptoTools.BuildLocalIDKey(LocalIDkey)
                If Not kundenC.localIdentifier = LocalIDkeyBerechnet Then
                    MessageBox.Show("Ihre Lizenz ist ungültig, LocalIdentifier konnte nicht verifiziert werden.")
                    custFile.closeAndQuit()
                    Me.Close()
                    Exit Sub
                End If

                ' The check fails only if countUsedLic returns more than the licence count. For
                ' example, 5 licences with 5 counted passes, but 6 counted fails.
                lics = Convert.ToInt64(kundenC.license)
                If lics < custFile.countUsedLic(lics) Then
                    MessageBox.Show("Ihre Lizenz ist ungültig, Lizenzüberschreitung festgestellt.")
                    custFile.closeAndQuit()
                    Me.Close()
                    Exit Sub
                End If
                ' The current Windows user must already be registered in the workbook.
                If custFile.searchUser(lics) = False Then
                    MessageBox.Show("Dieser Benutzer '" & readWusername() & "' hat keine Lizenz. Bitte tragen Sie den Benutzer zuerst in der Lizenzverwaltung ein.")
                    custFile.closeAndQuit()
                    Me.Close()
                    Exit Sub
                End If
                apptyp = kundenC.apptype
                Dim ins As New cls_insomanager(kundenC)
                ' The user record is read before closeAndQuit because the workbook is closed
                ' before the manager opens.
                user = custFile.getUser(readWusername())
                ins.setUser(user)
                custFile.closeAndQuit()
                ins.open()
                Me.Close()
                Exit Sub
            End If
            Dim LocalIDkey_, LocalIDkeyBerechnet_ As String
            Try
                LocalIDkey_ = readRegVals("localIdentifier")
            Catch ex As Exception
                MessageBox.Show(ex.Message)
                custFile.closeAndQuit()
                Me.Close()
                Exit Sub
            End Try

            LocalIDkeyBerechnet_ = CryptoTools.BuildLocalIDKey(LocalIDkey_)
            If Not kundenC.localIdentifier = LocalIDkeyBerechnet_ Then
                MessageBox.Show("Ihre Lizenz ist ungültig, LocalIdentifier konnte nicht verifiziert werden.")
                custFile.closeAndQuit()
                Me.Close()
                Exit Sub
            End If
            ' Licence administration edits the workbook, so it is opened only when the file is
            ' writable.
            If custFile.checkReadOnly() = True Then
                kundendatAlert(custFile)
                Exit Sub
            Else
                Dim form As New frm_licadmin(kundenC, custFile)
                form.Show()
                Me.Close()
                Exit Sub
            End If
        End If
        Dim LocalIDkeyRegisterPage As String
        Try
            LocalIDkeyRegisterPage = readRegVals("localIdentifier")
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            custFile.closeAndQuit()
            Me.Close()
            Exit Sub
        End Try
        ' The registry identifier must match, case-insensitively, the GetMd5Hash of this
        ' computer's name after ReplaceSpecialChars. Registration can therefore only start on the
        ' machine whose name produced the stored identifier.
        If Not LocalIDkeyRegisterPage.ToUpper = CryptoTools.GetMd5Hash(ReplaceSpecialChars(readComputerName())).ToUpper Then
            MessageBox.Show("Bitte starten Sie die Lizenzverwaltung auf dem Computer auf dem der InsOManager installiert wurde, um sich zu registrieren.")
            custFile.closeAndQuit()
            Me.Close()
            Exit Sub
        End If
        If custFile.checkReadOnly() = True Then
            kundendatAlert(custFile)
            Exit Sub
        Else
            ' A stored confirmationkey means registration was already submitted, so only
            ' activation remains. Otherwise registration starts from scratch.
            If kundenC.confirmationkey <> "" Then
                Dim form As New frm_activate(kundenC, custFile)
                form.Show()
                Me.Close()
            Else
                Dim form As frm_register
                Dim localIDkey As String
                localIDkey = CryptoTools.BuildLocalIDKey(LocalIDkeyRegisterPage)

                ' The "8" passed here is the same value the version check above accepts without
                ' clearing keys.
                form = New frm_register(kundenC, custFile, localIDkey, "8")
                form.Show()
                Me.Close()
            End If
        End If
        Me.Close()
    End Sub
End Class
End Namespace
