''' <summary>
''' Reads one column (ColumnName) from the rows of a found set, for an "IN (...)" list: ids as they
''' stand, or quoted text.
''' </summary>
Public Class myDataColumnsClass

    Public Property ColumnName As String

    Public Function GetColumnValues_int(ByVal pRow As DataRow) As String
        Return pRow(ColumnName).ToString()
    End Function

    Public Function GetColumnValues_string(ByVal pRow As DataRow) As String
        Return "'" & pRow(ColumnName).ToString().Replace("'", "''") & "'"
    End Function

End Class
