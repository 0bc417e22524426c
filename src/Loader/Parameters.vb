' Reads the loader's settings once, at construction, from Parameters.xml beside the running
' executable. The file is loaded into an XmlDocument and five element texts under /Configuration
' are copied into their properties. Callers then read connection strings and the temp path from
' the properties. Values set later only change this instance and are never written back to the
' file.
Imports System.Xml
Imports System.IO
Imports System.Reflection

Namespace Loader
Public Class Parameters
#Region " Deklarationen "
    Private sconnectionstringEDOKA As String
    Private sconnectionstringEDOKA_HOST As String
    Private sconnectionstringEDOKA_ZV As String
    Private sconnectionstringColdabgleich As String
    Private mtmppath As String
    Private sconnectiontmphost As String
    ''' <summary>
    ''' Held as a field, so the parsed document stays alive for the lifetime of the instance.
    ''' </summary>
    Private xmldoc As New XmlDocument
#End Region

#Region " Properties "
    Public Property ConnectionStringEDOKA() As String
        Get
            Return sconnectionstringEDOKA
        End Get
        Set(ByVal Value As String)
            sconnectionstringEDOKA = Value
        End Set
    End Property

    Public Property ConnectionStringEDOKA_HOST() As String
        Get
            Return sconnectionstringEDOKA_HOST
        End Get
        Set(ByVal Value As String)
            sconnectionstringEDOKA_HOST = Value
        End Set
    End Property

    Public Property ConnectionStringEDOKA_ZV() As String
        Get
            Return sconnectionstringEDOKA_ZV
        End Get
        Set(ByVal Value As String)
            sconnectionstringEDOKA_ZV = Value
        End Set
    End Property

    Public Property ConnectionStringColdabgleich() As String
        Get
            Return sconnectionstringColdabgleich
        End Get
        Set(ByVal Value As String)
            sconnectionstringColdabgleich = Value
        End Set
    End Property

    Public Property TMPPath() As String
        Get
            Return mtmppath
        End Get
        Set(ByVal Value As String)
            mtmppath = Value
        End Set
    End Property

    ''' <summary>
    ''' No element in the file feeds this property, so it stays Nothing until a caller assigns it.
    ''' </summary>
    Public Property ConnectionStringTmpHost() As String
        Get
            Return sconnectiontmphost
        End Get
        Set(ByVal Value As String)
            sconnectiontmphost = Value
        End Set
    End Property
#End Region

#Region " Konstruktor "
    Public Sub New()
        ' Load throws if the file is missing or not well-formed XML, so no instance is created.
        xmldoc.Load(ApplicationPath() & "Parameters.xml")

        ' SelectSingleNode returns Nothing when an element is absent, and reading InnerText then
        ' throws NullReferenceException, so every path here must exist in the file.
        ConnectionStringEDOKA = xmldoc.SelectSingleNode("/Configuration/SQLConnEDOKA").InnerText
        ConnectionStringEDOKA_HOST = xmldoc.SelectSingleNode("/Configuration/SQLConnHOST").InnerText
        ConnectionStringEDOKA_ZV = xmldoc.SelectSingleNode("/Configuration/SQLConnZV").InnerText
        ConnectionStringColdabgleich = xmldoc.SelectSingleNode("/Configuration/SQLConnColdabgleich").InnerText
        TMPPath = xmldoc.SelectSingleNode("/Configuration/TMPPath").InnerText
    End Sub
#End Region

#Region " Methoden "
    Public Function ApplicationPath() As String
        ' The trailing backslash lets callers append a file name directly, as the constructor does
        ' with "Parameters.xml".
        Return Path.GetDirectoryName(Assembly.GetEntryAssembly().Location) & "\"
    End Function
#End Region
End Class
End Namespace
