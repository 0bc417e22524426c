' Writes a DataTable as comma-separated lines to a TextWriter or a StreamWriter, with an optional
' header line of column names. Each header name and cell goes through GetWriteableValue, so both
' use the same null handling and quoting.
Imports System.IO

Namespace Loader
Public Class DataTableHelper

    ''' <summary>
    ''' Writes the optional header, then one line per row with cells in column order; a table with
    ''' no rows produces only the header.
    ''' </summary>
    Public Shared Sub ProduceCSV(dt As DataTable, httpStream As TextWriter, WriteHeader As Boolean)
        If WriteHeader Then
            Dim aryColumnNames As String() = New String(dt.Columns.Count - 1) {}

            For iColumn As Integer = 0 To dt.Columns.Count - 1
                aryColumnNames(iColumn) = dt.Columns(iColumn).ColumnName
                ' Column names are quoted by the same rule as cells, so a name containing a comma
                ' is wrapped in quotes.
                aryColumnNames(iColumn) = GetWriteableValue(aryColumnNames(iColumn))
            Next

            httpStream.WriteLine(String.Join(",", aryColumnNames))
        End If

        For iRow As Integer = 0 To dt.Rows.Count - 1
            Dim aryFields As String() = New String(dt.Columns.Count - 1) {}

            For iColumn As Integer = 0 To dt.Columns.Count - 1
                Dim o As Object = dt.Rows(iRow)(iColumn)
                aryFields(iColumn) = GetWriteableValue(o)
            Next

            httpStream.WriteLine(String.Join(",", aryFields))
        Next
    End Sub

    ''' <summary>
    ''' Produces the same output as the TextWriter overload. A StreamWriter argument binds here
    ''' because it is the more specific type.
    ''' </summary>
    Public Shared Sub ProduceCSV(dt As DataTable, ByVal file As System.IO.StreamWriter, WriteHeader As Boolean)
        If WriteHeader Then
            Dim aryColumnNames As String() = New String(dt.Columns.Count - 1) {}

            For iColumn As Integer = 0 To dt.Columns.Count - 1
                aryColumnNames(iColumn) = dt.Columns(iColumn).ColumnName
                aryColumnNames(iColumn) = GetWriteableValue(aryColumnNames(iColumn))
            Next

            file.WriteLine(String.Join(",", aryColumnNames))
        End If

        For iRow As Integer = 0 To dt.Rows.Count - 1
            Dim aryFields As String() = New String(dt.Columns.Count - 1) {}

            For iColumn As Integer = 0 To dt.Columns.Count - 1
                Dim o As Object = dt.Rows(iRow)(iColumn)
                aryFields(iColumn) = GetWriteableValue(o)
            Next

            file.WriteLine(String.Join(",", aryFields))
        Next
    End Sub

    Public Shared Function GetWriteableValue(o As Object) As String
        ' Nothing and DBNull both become an empty field, so a null cell and an empty string look
        ' the same in the output.
        If o Is Nothing OrElse IsDBNull(o) Then Return ""
        ' Only a comma triggers quoting: 42 gives 42 and a,b gives "a,b". Quotes and line breaks
        ' inside a value are written unchanged.
        If o.ToString().IndexOf(",") = -1 Then Return o.ToString()
        Return """" & o.ToString() & """"
    End Function

End Class
End Namespace
