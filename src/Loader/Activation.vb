' Plain data classes for license activation. Activation carries a single key, ActivationRequest
' bundles the fields sent to activate a product, and ActivationResponse reuses all of those fields
' and adds an activation code and an error text.
Namespace Loader
Public Class Activation
    Public Property ActivationKey As String
End Class

Public Class ActivationRequest
    Public Property confirmationCode As String
    Public Property pVersion As String
    Public Property pType As Long
    Public Property nbrLicenses As Long
    Public Property localIdentifier As String
    Public Property userEmail As String

    ''' <summary>
    ''' Parameters share the property names, so Me. is needed to reach the properties; without it
    ''' each line would assign the parameter to itself.
    ''' </summary>
    Public Sub New(confirmationCode As String, pVersion As String, pType As Long, nbrLicenses As Long, localIdentifier As String, userEmail As String)
        Me.confirmationCode = confirmationCode
        Me.pVersion = pVersion
        Me.pType = pType
        Me.nbrLicenses = nbrLicenses
        Me.localIdentifier = localIdentifier
        Me.userEmail = userEmail
        Me.confirmationCode = confirmationCode
        Me.pVersion = pVersion
    End Sub
    Public Sub New(email As String, stringToEncode As String)

    End Sub
    ''' <summary>
    ''' Leaves every String property as Nothing and both Long properties at 0; ActivationResponse
    ''' builds on this constructor.
    ''' </summary>
    Public Sub New()
    End Sub

End Class

Public Class ActivationResponse
    Inherits ActivationRequest
    Public Property activationCode As String
    Public Property anError As String
    Public Sub New()
        MyBase.New()
    End Sub
End Class

End Namespace
