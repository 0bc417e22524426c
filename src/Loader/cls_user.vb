' Plain user record; the parameterless constructor fills winusername from readWusername, while the
' other takes it directly.
Namespace Loader
Public Class cls_user
    Public firstname As String
    Public lastname As String
    Public winusername As String
    Public role As String
    Sub New()
        winusername = readWusername()
    End Sub
    Sub New(userName As String)
        winusername = userName
    End Sub

End Class
End Namespace
