' Holds the customer, role and optional user needed to start the Steuerung.xlam add-in, found
' under findPath(). open launches the add-in in a visible, read-only Excel and hands these values
' to its startup macro. The add-in's file is checked both at construction and in open.
Namespace Loader
Public Class cls_insomanager
    Private steuerungsfile As String
    Private insManType As String
    Private myCustomer As cls_customer
    Private myRole As String
    Private user As cls_user

    ''' <summary>
    ''' When the file is missing, the customer is not stored, and open later returns without doing
    ''' anything.
    ''' </summary>
    Sub New(mCustomer As cls_customer)
        steuerungsfile = getFilename()
        If IO.File.Exists(steuerungsfile) = False Then
            MessageBox.Show("Steuerung wurde nicht gefunden. Ihre Installation ist fehlerhaft.")
            Exit Sub
        End If
        Me.myCustomer = mCustomer
    End Sub
    Public Sub open()
        ' A missing control workbook was already reported by the constructor.
        If IO.File.Exists(steuerungsfile) = False Then Exit Sub
        Dim myXl As New cls_excelfile(steuerungsfile, True)
        ' Callers that set only a role (activation, sale confirmation) start as the current user.
        myXl.passDataDir(myCustomer, If(user, New cls_user() With {.role = myRole}))
    End Sub

    Public Function getFilename() As String
        Dim path As String = findPath()
        path += "\Steuerung.xlam"
        Return path
    End Function

    Sub setRole(role As String)
        myRole = role
    End Sub
    Sub setUser(myUser As cls_user)
        user = myUser
    End Sub
    Sub setCustomer(customer As cls_customer)
        myCustomer = customer
    End Sub
    Function getCustomer() As cls_customer
        Return myCustomer
    End Function
    Function getRole() As String
        Return myRole
    End Function


End Class
End Namespace
