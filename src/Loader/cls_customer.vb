' Groups customer, license and machine details in public String fields. Constructing one fills
' adminwinusername from utils.readWusername, while every other field starts as Nothing until
' assigned.
Namespace Loader
Public Class cls_customer
    Public processID As String
    Public institution As String
    Public localIdentifier As String
    Public confirmationkey As String
    Public license As String
    Public version As String
    Public verifykey As String
    Public verifydat As String
    Public stringToEncode As String
    Public apptype As String
    Public adminwinusername As String
    Public email As String
    Public saleconfirmed As String
    Public encryption As String
    Public Sub New()
        adminwinusername = utils.readWusername()
    End Sub
End Class
End Namespace
