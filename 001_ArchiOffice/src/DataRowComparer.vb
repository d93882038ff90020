''' <summary>
''' Typed equality comparer for DataRow subclasses that hands both equality and hashing to the
''' framework's default DataRowComparer, which compares rows by their column values rather than by
''' reference, so equal rows match in sets, dictionaries or Distinct.
''' </summary>
Public NotInheritable Class DataRowComparer(Of TDataRow As DataRow)
    Implements IEqualityComparer(Of TDataRow)

    Public Overloads Function [Equals](ByVal leftRow As TDataRow, ByVal rightRow As TDataRow) As Boolean Implements IEqualityComparer(Of TDataRow).Equals
        Return System.Data.DataRowComparer.Default.Equals(leftRow, rightRow)
    End Function

    Public Overloads Function GetHashCode(ByVal obj As TDataRow) As Integer Implements IEqualityComparer(Of TDataRow).GetHashCode
        Return System.Data.DataRowComparer.Default.GetHashCode(obj)
    End Function
End Class
