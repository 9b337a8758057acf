' Turns DataTable and DataSet contents into nested dictionaries. Each table becomes a list of
' rows, and each row maps column names to cell values. The result is keyed by table name, which is
' a shape that serializes directly to JSON objects and arrays.
Imports System.Web

Public Class JSONHelper
#Region "Private Method"
    ''' <summary>
    ''' Each row becomes one dictionary filled in column order, so columns Id and Name over two rows
    ''' give a list of two dictionaries, each with keys Id and Name; null cells stay DBNull.Value
    ''' rather than Nothing.
    ''' </summary>
    Private Shared Function DataRowsToDictionary(ByVal table As DataTable) As System.Collections.Generic.List(Of Dictionary(Of String, Object))
        Dim rowsList As New System.Collections.Generic.List(Of Dictionary(Of String, Object))()
        For Each row As DataRow In table.Rows
            Dim rowDic As New System.Collections.Generic.Dictionary(Of String, Object)()
            For i As Integer = 0 To table.Columns.Count - 1
                rowDic.Add(table.Columns(i).ColumnName, row(i))
            Next
            rowsList.Add(rowDic)
        Next
        Return rowsList
    End Function
#End Region

    Public Shared Function DataTableToJson(ByVal table As DataTable) As Dictionary(Of String, Object)
        Return New Dictionary(Of String, Object)() From {{table.TableName, DataRowsToDictionary(table)}}
    End Function

    ''' <summary>
    ''' An empty DataSet returns an empty dictionary, and Add throws if two tables share a
    ''' TableName.
    ''' </summary>
    Public Shared Function DataSetToJson(ByVal data As DataSet) As Dictionary(Of String, Object)
        Dim dictionary As New Dictionary(Of String, Object)()
        For Each table As DataTable In data.Tables
            dictionary.Add(table.TableName, DataRowsToDictionary(table))
        Next
        Return dictionary
    End Function
End Class
