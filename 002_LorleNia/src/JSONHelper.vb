' Turns ADO.NET data into nested dictionaries keyed by table name, where each table maps to a list
' of rows and each row is a dictionary from column name to cell value. Both public methods share
' the private row converter, so a single table and a whole DataSet produce the same shape.
Imports System.Collections.Generic
Imports System.Linq
Imports System.Web
Imports System.Data

Public Class JSONHelper

    Private Shared Function DataRowsToDictionary(table As DataTable) As List(Of Dictionary(Of String, Object))
        Dim rowsList As New List(Of Dictionary(Of String, Object))()
        For Each row As DataRow In table.Rows
            Dim currentRow As New Dictionary(Of String, Object)()
            For col As Integer = 0 To table.Columns.Count - 1
                ' Cell values go in as stored, so a database null stays DBNull.Value rather than
                ' Nothing.
                currentRow.Add(table.Columns(col).ColumnName, row(col))
            Next
            rowsList.Add(currentRow)
        Next

        Return rowsList
    End Function

    Public Shared Function DataTableToJson(table As DataTable) As Dictionary(Of String, Object)
        Dim jsonDict As New Dictionary(Of String, Object)()
        jsonDict.Add(table.TableName, DataRowsToDictionary(table))

        Return jsonDict
    End Function

    Public Shared Function DataSetToJson(data As DataSet) As Dictionary(Of String, Object)
        Dim jsonDict As New Dictionary(Of String, Object)()

        For Each table As DataTable In data.Tables
            ' Dictionary.Add throws on a repeated key, so each table's TableName must be distinct
            ' here.
            jsonDict.Add(table.TableName, DataRowsToDictionary(table))
        Next

        Return jsonDict
    End Function

End Class
