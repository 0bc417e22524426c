' Checks the command-line arguments for a loader run and declares clsTmphost, a record of SqlTypes
' values. CheckArgs reads the type from args(1) and, for recognised types, the input file path
' from args(2). It returns True only when the type is known and that file exists on disk. Every
' failure prints a console message and returns False instead of throwing. clsTmphost has one
' property per column, and null checks in some setters enforce which values are required.
Imports System.IO

Namespace Loader
''' <summary>
''' Holds the argument values parsed by CheckArgs, which assigns Typ and inputfilename; Anzahl is
''' never assigned by CheckArgs, so it keeps whatever a caller sets.
''' </summary>
Public Class clsArgs
    ''' <summary>
    ''' Plain strings with no validation in their setters; each stays Nothing until assigned.
    ''' </summary>
    Private m_typ As String, m_anzahl As String, m_filename As String

    Public Property Typ() As String
        Get
            Return m_typ
        End Get
        Set(ByVal value As String)
            m_typ = value
        End Set
    End Property

    Public Property Anzahl() As String
        Get
            Return m_anzahl
        End Get
        Set(ByVal value As String)
            m_anzahl = value
        End Set
    End Property

    Public Property inputfilename() As String
        Get
            Return m_filename
        End Get
        Set(ByVal value As String)
            m_filename = value
        End Set
    End Property

    ''' <summary>
    ''' Returns True only when args(1) is a known type and the path in args(2) names an existing
    ''' file. Any missing index throws and lands in the Catch, so a short array returns False rather
    ''' than crashing.
    ''' </summary>
    Public Function CheckArgs(ByVal args() As String) As Boolean
        Try
            ' args(0) is never read. Typ keeps the caller's casing, while every comparison below
            ' goes through UCase, so "edoka" matches "EDOKA".
            Typ = args(1)

            ' The Or operands do not short-circuit, so every comparison runs; this is harmless
            ' because UCase has no side effects.
            If UCase(Typ) = "BL" Or UCase(Typ) = "BL1" Or UCase(Typ) = "EDOKA" Or UCase(Typ) = "DOK" Or UCase(Typ) = "EDEXBL" Or UCase(Typ) = "EDEXBL1" Or UCase(Typ) = "MFS" Or UCase(Typ) = "DOKS" Then
                inputfilename = args(2)
                ' File.Exists returns False rather than throwing for a missing or malformed path,
                ' so a bad path ends here with a message and False.
                If Not File.Exists(inputfilename) Then
                    Console.WriteLine("Inputfile " & inputfilename & " nicht vorhandne.")
                    Return False
                Else
                    Return True
                End If
            Else
                ' VV is checked the same way as the first list, but in its own branch. Both of its
                ' paths return, so only types outside the first list and VV reach the next check.
                If UCase(Typ) = "VV" Then
                    inputfilename = args(2)
                    If Not File.Exists(inputfilename) Then
                        Console.WriteLine("Inputfile " & inputfilename & " nicht vorhandne.")
                        Return False
                    Else
                        Return True
                    End If
                End If

                ' True when the type is none of ZV, HOST, HOST1, HOST2, HOSTMINI or HOST1MINI.
                ' Such a type is rejected before args(2) is read, so the printed name is whatever
                ' inputfilename already held, which is Nothing on a fresh instance.
                If UCase(Typ) <> "ZV" And UCase(Typ) <> "HOST" And UCase(Typ) <> "HOST1" And UCase(Typ) <> "HOST2" And UCase(Typ) <> "HOSTMINI" And UCase(Typ) <> "HOST1MINI" Then
                    Console.WriteLine("Inputfile " & inputfilename & " nicht vorhandne.")
                    Return False
                Else
                    ' Example: args {"run", "Host1", "in.dat"}; UCase gives "HOST1", which fails
                    ' the first list and VV but is in this list, so in.dat is read here and
                    ' checked for existence.
                    inputfilename = args(2)

                    If Not File.Exists(inputfilename) Then
                        Console.WriteLine("Inputfile " & inputfilename & " nicht vorhandne.")
                        Return False
                    Else
                        Return True
                    End If
                End If
            End If
        Catch ex As Exception
            ' Reached on any exception, mainly IndexOutOfRangeException when args has fewer than
            ' two elements, or fewer than three for a recognised type. An unrecognised type needs
            ' only two elements to return False earlier.
            Console.WriteLine("Fehlende Anzahl Argumente (Typ, Anzahl, Inputfilename)")
            Return False
        End Try
    End Function
End Class
End Namespace

Namespace Loader.coldabgleich.host
''' <summary>
''' Declares only typed properties over private fields; anything else comes from
''' clsDBInteractionBase. Required columns are enforced by setters that reject Null, and the other
''' setters accept any value.
''' </summary>
Public Class clsTmphost
    Inherits Loader.clsDBInteractionBase
#Region "Private Attributes"
    ''' <summary>
    ''' The prefixes follow the field types: l for SqlInt64, i for SqlInt32, s for SqlString and da
    ''' for SqlDateTime. A SqlTypes value that was never assigned is Null, so an unset property
    ''' reads as Null even when its setter forbids Null.
    ''' </summary>
    Private m_lPk As SqlTypes.SqlInt64
    Private m_iInrpar00_zusteller As SqlTypes.SqlInt32
    Private m_iInrpar00_inhaber As SqlTypes.SqlInt32
    Private m_sMailingProductBezeichnung As SqlTypes.SqlString
    Private m_sLoadid As SqlTypes.SqlString
    Private m_sEx As SqlTypes.SqlString
    Private m_sStandamdatum As SqlTypes.SqlString
    Private m_sDokumenttypnr As SqlTypes.SqlString
    Private m_sMetatype As SqlTypes.SqlString
    Private m_sMailingProduct As SqlTypes.SqlString
    Private m_sBetreffzeile As SqlTypes.SqlString
    Private m_sPartnernr_inhaber As SqlTypes.SqlString
    Private m_sManr As SqlTypes.SqlString
    Private m_sOrdertype As SqlTypes.SqlString
    Private m_sXomaDocID As SqlTypes.SqlString
    Private m_sTransactnr As SqlTypes.SqlString
    Private m_sValutadatum As SqlTypes.SqlString
    Private m_sReferenzzeile2 As SqlTypes.SqlString
    Private m_sValorennr As SqlTypes.SqlString
    Private m_sValutadatum1 As SqlTypes.SqlString
    Private m_sPartnername_inhaber As SqlTypes.SqlString
    Private m_sPartnernr_zusteller As SqlTypes.SqlString
    Private m_sReferenzzeile1 As SqlTypes.SqlString
    Private m_sPartnername_zusteller As SqlTypes.SqlString
    Private m_sNachvollziehbarkeit As SqlTypes.SqlString
    Private m_sArchivdatum As SqlTypes.SqlString
    Private m_sVvextern1 As SqlTypes.SqlString
    Private m_sVvextern2 As SqlTypes.SqlString
    Private m_sIsinnr As SqlTypes.SqlString
    Private m_sDokumentid As SqlTypes.SqlString
    Private m_sAnzahlseiten As SqlTypes.SqlString
    Private m_daInserttimestamp As SqlTypes.SqlDateTime
#End Region
#Region "Public Properties"
    Public Property sPartnernr_inhaber() As SqlTypes.SqlString
        Get
            Return m_sPartnernr_inhaber
        End Get
        Set(ByVal Value As SqlTypes.SqlString)
            ' Only SqlString.Null is rejected; an empty string passes. sPartnername_inhaber,
            ' sValutadatum, sDokumentid, sAnzahlseiten, sNachvollziehbarkeit, sArchivdatum and lPk
            ' use the same check.
            If Value.IsNull Then
                Throw New ArgumentOutOfRangeException("sPartnernr_inhaber", "sPartnernr_inhaber can't be NULL")
            End If
            m_sPartnernr_inhaber = Value
        End Set
    End Property

    Public Property sPartnernr_zusteller() As SqlTypes.SqlString
        Get
            Return m_sPartnernr_zusteller
        End Get
        Set(ByVal Value As SqlTypes.SqlString)
            ' No null check here, so Null is stored as given; this holds for every setter without
            ' an IsNull test.
            m_sPartnernr_zusteller = Value
        End Set
    End Property

    Public Property sPartnername_inhaber() As SqlTypes.SqlString
        Get
            Return m_sPartnername_inhaber
        End Get
        Set(ByVal Value As SqlTypes.SqlString)
            If Value.IsNull Then
                Throw New ArgumentOutOfRangeException("sPartnername_inhaber", "sPartnername_inhaber can't be NULL")
            End If
            m_sPartnername_inhaber = Value
        End Set
    End Property

    Public Property sPartnername_zusteller() As SqlTypes.SqlString
        Get
            Return m_sPartnername_zusteller
        End Get
        Set(ByVal Value As SqlTypes.SqlString)
            m_sPartnername_zusteller = Value
        End Set
    End Property

    Public Property sReferenzzeile1() As SqlTypes.SqlString
        Get
            Return m_sReferenzzeile1
        End Get
        Set(ByVal Value As SqlTypes.SqlString)
            m_sReferenzzeile1 = Value
        End Set
    End Property

    Public Property sReferenzzeile2() As SqlTypes.SqlString
        Get
            Return m_sReferenzzeile2
        End Get
        Set(ByVal Value As SqlTypes.SqlString)
            m_sReferenzzeile2 = Value
        End Set
    End Property

    Public Property sValutadatum() As SqlTypes.SqlString
        Get
            Return m_sValutadatum
        End Get
        Set(ByVal Value As SqlTypes.SqlString)
            ' The value stays a string, with no date parsing or format check, so any non-null text
            ' is accepted.
            If Value.IsNull Then
                Throw New ArgumentOutOfRangeException("sValutadatum", "sValutadatum can't be NULL")
            End If
            m_sValutadatum = Value
        End Set
    End Property

    Public Property sValutadatum1() As SqlTypes.SqlString
        Get
            Return m_sValutadatum1
        End Get
        Set(ByVal Value As SqlTypes.SqlString)
            m_sValutadatum1 = Value
        End Set
    End Property

    Public Property sValorennr() As SqlTypes.SqlString
        Get
            Return m_sValorennr
        End Get
        Set(ByVal Value As SqlTypes.SqlString)
            m_sValorennr = Value
        End Set
    End Property

    Public Property sIsinnr() As SqlTypes.SqlString
        Get
            Return m_sIsinnr
        End Get
        Set(ByVal Value As SqlTypes.SqlString)
            m_sIsinnr = Value
        End Set
    End Property

    Public Property sDokumentid() As SqlTypes.SqlString
        Get
            Return m_sDokumentid
        End Get
        Set(ByVal Value As SqlTypes.SqlString)
            If Value.IsNull Then
                Throw New ArgumentOutOfRangeException("sDokumentid", "sDokumentid can't be NULL")
            End If
            m_sDokumentid = Value
        End Set
    End Property

    Public Property sAnzahlseiten() As SqlTypes.SqlString
        Get
            Return m_sAnzahlseiten
        End Get
        Set(ByVal Value As SqlTypes.SqlString)
            ' The page count is kept as text, so "abc" passes as long as it is not Null.
            If Value.IsNull Then
                Throw New ArgumentOutOfRangeException("sAnzahlseiten", "sAnzahlseiten can't be NULL")
            End If
            m_sAnzahlseiten = Value
        End Set
    End Property

    Public Property sNachvollziehbarkeit() As SqlTypes.SqlString
        Get
            Return m_sNachvollziehbarkeit
        End Get
        Set(ByVal Value As SqlTypes.SqlString)
            If Value.IsNull Then
                Throw New ArgumentOutOfRangeException("sNachvollziehbarkeit", "sNachvollziehbarkeit can't be NULL")
            End If
            m_sNachvollziehbarkeit = Value
        End Set
    End Property

    Public Property sArchivdatum() As SqlTypes.SqlString
        Get
            Return m_sArchivdatum
        End Get
        Set(ByVal Value As SqlTypes.SqlString)
            If Value.IsNull Then
                Throw New ArgumentOutOfRangeException("sArchivdatum", "sArchivdatum can't be NULL")
            End If
            m_sArchivdatum = Value
        End Set
    End Property

    Public Property sVvextern1() As SqlTypes.SqlString
        Get
            Return m_sVvextern1
        End Get
        Set(ByVal Value As SqlTypes.SqlString)
            m_sVvextern1 = Value
        End Set
    End Property

    Public Property sVvextern2() As SqlTypes.SqlString
        Get
            Return m_sVvextern2
        End Get
        Set(ByVal Value As SqlTypes.SqlString)
            m_sVvextern2 = Value
        End Set
    End Property

    Public Property sEx() As SqlTypes.SqlString
        Get
            Return m_sEx
        End Get
        Set(ByVal Value As SqlTypes.SqlString)
            m_sEx = Value
        End Set
    End Property

    Public Property sStandamdatum() As SqlTypes.SqlString
        Get
            Return m_sStandamdatum
        End Get
        Set(ByVal Value As SqlTypes.SqlString)
            m_sStandamdatum = Value
        End Set
    End Property

    Public Property sDokumenttypnr() As SqlTypes.SqlString
        Get
            Return m_sDokumenttypnr
        End Get
        Set(ByVal Value As SqlTypes.SqlString)
            m_sDokumenttypnr = Value
        End Set
    End Property

    Public Property sLoadid() As SqlTypes.SqlString
        Get
            Return m_sLoadid
        End Get
        Set(ByVal Value As SqlTypes.SqlString)
            m_sLoadid = Value
        End Set
    End Property

    Public Property daInserttimestamp() As SqlTypes.SqlDateTime
        Get
            Return m_daInserttimestamp
        End Get
        Set(ByVal Value As SqlTypes.SqlDateTime)
            ' Null is accepted, and no timestamp is filled in by this class.
            m_daInserttimestamp = Value
        End Set
    End Property

    Public Property iInrpar00_inhaber() As SqlTypes.SqlInt32
        Get
            Return m_iInrpar00_inhaber
        End Get
        Set(ByVal Value As SqlTypes.SqlInt32)
            m_iInrpar00_inhaber = Value
        End Set
    End Property

    Public Property iInrpar00_zusteller() As SqlTypes.SqlInt32
        Get
            Return m_iInrpar00_zusteller
        End Get
        Set(ByVal Value As SqlTypes.SqlInt32)
            m_iInrpar00_zusteller = Value
        End Set
    End Property

    Public Property sMailingProductBezeichnung() As SqlTypes.SqlString
        Get
            Return m_sMailingProductBezeichnung
        End Get
        Set(ByVal Value As SqlTypes.SqlString)
            m_sMailingProductBezeichnung = Value
        End Set
    End Property

    Public Property sMetatype() As SqlTypes.SqlString
        Get
            Return m_sMetatype
        End Get
        Set(ByVal Value As SqlTypes.SqlString)
            m_sMetatype = Value
        End Set
    End Property

    Public Property sOrdertype() As SqlTypes.SqlString
        Get
            Return m_sOrdertype
        End Get
        Set(ByVal Value As SqlTypes.SqlString)
            m_sOrdertype = Value
        End Set
    End Property

    Public Property sXomaDocID() As SqlTypes.SqlString
        Get
            Return m_sXomaDocID
        End Get
        Set(ByVal Value As SqlTypes.SqlString)
            m_sXomaDocID = Value
        End Set
    End Property

    Public Property sTransactnr() As SqlTypes.SqlString
        Get
            Return m_sTransactnr
        End Get
        Set(ByVal Value As SqlTypes.SqlString)
            m_sTransactnr = Value
        End Set
    End Property

    Public Property sManr() As SqlTypes.SqlString
        Get
            Return m_sManr
        End Get
        Set(ByVal Value As SqlTypes.SqlString)
            m_sManr = Value
        End Set
    End Property

    Public Property sMailingProduct() As SqlTypes.SqlString
        Get
            Return m_sMailingProduct
        End Get
        Set(ByVal Value As SqlTypes.SqlString)
            m_sMailingProduct = Value
        End Set
    End Property

    Public Property sBetreffzeile() As SqlTypes.SqlString
        Get
            Return m_sBetreffzeile
        End Get
        Set(ByVal Value As SqlTypes.SqlString)
            m_sBetreffzeile = Value
        End Set
    End Property
    Public Property lPk() As SqlTypes.SqlInt64
        Get
            Return m_lPk
        End Get
        Set(ByVal Value As SqlTypes.SqlInt64)
            ' Any Int64, including 0 or a negative number, passes; only Null is refused.
            If Value.IsNull Then
                Throw New ArgumentOutOfRangeException("lPk", "lPk can't be NULL")
            End If
            m_lPk = Value
        End Set
    End Property
#End Region
End Class
End Namespace
