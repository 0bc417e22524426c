' Shows license figures for one customer and opens the user-license form. Load and usedLicUpdate
' both parse the customer's license string to a number, pass it to customerFile.countUsedLic and
' display the returned count. usedLicUpdate repeats only that count and is public, and this form
' passes itself to frm_userForm. Closing this form always ends with closeAndQuit on the customer
' file it was given.
Imports System.Windows.Forms
Namespace Loader
Public Class frm_licadmin
    Dim customerFile As cls_customerfile
    Dim myCustomer As cls_customer

    Public Sub New(U As cls_customer, uf As cls_customerfile)
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        myCustomer = U
        customerFile = uf

    End Sub

    Private Sub frm_licadmin_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' Runs however the form is closed, whether by the cancel button, the window's close box or
        ' code.
        customerFile.closeAndQuit()
    End Sub

    Private Sub frm_licadmin_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim noLic As String
        Dim nUnb As Long
        Dim nUsed As Long

        txt_confkey.Text = myCustomer.confirmationkey
        noLic = myCustomer.license
        ' Convert.ToInt64 turns "25" into 25 and Nothing into 0, but throws on non-numeric or
        ' out-of-range text.
        nUnb = Convert.ToInt64(noLic)
        txt_noLic.Text = noLic
        nUsed = customerFile.countUsedLic(nUnb)
        txt_usedLic.Text = CStr(nUsed)

    End Sub

    Public Sub usedLicUpdate()
        Dim nUsed As Long
        Dim noLic As String
        Dim nUnb As Long

        noLic = myCustomer.license
        nUnb = Convert.ToInt64(noLic)
        nUsed = customerFile.countUsedLic(nUnb)
        txt_usedLic.Text = CStr(nUsed)

    End Sub

    Public Sub pwdSetUpdate()

    End Sub


    Private Sub btn_setUserLic_Click(sender As Object, e As EventArgs) Handles btn_setUserLic.Click
        Dim useradmin As frm_userForm


        ' The third argument hands this form to the user form.
        useradmin = New frm_userForm(myCustomer, customerFile, Me)

        useradmin.Show()

        ' utils.FormAbort is a shared flag read right after Show returns. If it is set, the new
        ' form is closed and the flag is reset so the next click starts clear. Otherwise this form
        ' hides while the user form stays open.
        If utils.FormAbort Then
            useradmin.Close()
            utils.FormAbort = False
            Exit Sub
        End If
        Me.Hide()
    End Sub

    Private Sub btn_abbrechen_Click(sender As Object, e As EventArgs) Handles btn_abbrechen.Click
        Me.Close()
    End Sub

    Private Sub btn_extendLic_Click(sender As Object, e As EventArgs)
        MessageBox.Show("Diese Funktion ist zur Zeit noch nicht verfügbar.")
    End Sub

    Private Sub btn_licinfo_Click(sender As Object, e As EventArgs)
        MessageBox.Show("Diese Funktion ist zur Zeit noch nicht verfügbar.")
    End Sub
End Class
End Namespace
