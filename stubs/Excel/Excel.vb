' Stand-in for Microsoft.Office.Interop.Excel (Excel itself can't be had here).
' SKELETON: compile-level only, to be filled by the Excel issue.
Namespace Microsoft.Office.Interop.Excel
    Public Enum XlFileFormat
        xlExcel5 = 39
    End Enum
    Public Enum XlSaveAsAccessMode
        xlNoChange = 1
    End Enum
    Public Enum XlSaveConflictResolution
        xlLocalSessionChanges = 2
    End Enum

    Public Class Application
        Public Property DisplayAlerts As Boolean
        Public Property Visible As Boolean
        Public ReadOnly Property Workbooks As Workbooks
        Public Function Run(macro As Object, ParamArray args() As Object) As Object
            Throw New NotImplementedException()
        End Function
        Public Sub Quit()
        End Sub
    End Class

    Public Class Workbooks
        Public Function Open(Filename As String, Optional UpdateLinks As Object = Nothing, Optional [ReadOnly] As Object = Nothing, Optional Format As Object = Nothing, Optional Password As Object = Nothing, Optional WriteResPassword As Object = Nothing, Optional IgnoreReadOnlyRecommended As Object = Nothing, Optional Origin As Object = Nothing, Optional Delimiter As Object = Nothing, Optional Editable As Object = Nothing, Optional Notify As Object = Nothing) As Workbook
            Throw New NotImplementedException()
        End Function
    End Class

    Public Class Workbook
        Public ReadOnly Property Worksheets As Object
        Public ReadOnly Property Sheets As Object
        Public ReadOnly Property ActiveSheet As Object
        Public ReadOnly Property Names As Object
        Public ReadOnly Property Windows As Object
        Public ReadOnly Property [ReadOnly] As Boolean
        Public Sub Protect(Optional Password As Object = Nothing, Optional [Structure] As Object = Nothing, Optional Windows As Object = Nothing)
        End Sub
        Public Sub Save()
        End Sub
        Public Sub Close(Optional SaveChanges As Object = Nothing)
        End Sub
        Public Sub SaveAs(Optional Filename As Object = Nothing, Optional FileFormat As Object = Nothing, Optional Password As Object = Nothing, Optional WriteResPassword As Object = Nothing, Optional ReadOnlyRecommended As Object = Nothing, Optional CreateBackup As Object = Nothing, Optional AccessMode As XlSaveAsAccessMode = XlSaveAsAccessMode.xlNoChange, Optional ConflictResolution As Object = Nothing)
        End Sub
    End Class

    Public Class Worksheet
        Public Sub Activate()
        End Sub
        Public Function Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range
            Throw New NotImplementedException()
        End Function
        Public ReadOnly Property UsedRange As Range
        Public Function Cells(row As Object, col As Object) As Range
            Throw New NotImplementedException()
        End Function
    End Class

    Public Class Range
        Implements IEnumerable
        Public Property Value As Object
        Public Property Rows(Optional index As Object = Nothing) As Object
            Get
                Throw New NotImplementedException()
            End Get
            Set(v As Object)
            End Set
        End Property
        Public Sub ClearContents()
        End Sub
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Throw New NotImplementedException()
        End Function
    End Class

    Public Class Name
        Public Property Name As String
    End Class
End Namespace
