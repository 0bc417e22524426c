' Contract for data-access classes: Boolean insert, update and delete, plus SelectOne and
' SelectAll returning DataTable.
Imports System.Data
Imports System.Data.SqlClient

Namespace Loader.coldabgleich.host
Public Interface ICommonDBAccess
#Region " General "
    Function Insert() As Boolean
    Function Update() As Boolean
    Function Delete() As Boolean

    Function SelectOne() As DataTable
    Function SelectAll() As DataTable
#End Region
End Interface
End Namespace
