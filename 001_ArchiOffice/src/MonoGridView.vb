''' <summary>
''' Not part of the product: a GridView for Mono 6.8, whose GridView hands a Delete command's
''' CommandArgument to DeleteRow as a row index and reads that row and its data key, so a grid bound
''' in code whose delete button carries a record id (Contact_Event's events) ends in
''' ArgumentOutOfRangeException after the page's RowCommand has deleted the record. Like .NET, a grid
''' not bound through a data source control only raises RowDeleting. Markup maps asp:GridView to it.
''' </summary>
Public Class MonoGridView
    Inherits GridView

    Public Overrides Sub DeleteRow(ByVal rowIndex As Integer)
        If IsBoundUsingDataSourceID Then
            MyBase.DeleteRow(rowIndex)
        Else
            OnRowDeleting(New GridViewDeleteEventArgs(rowIndex))
        End If
    End Sub
End Class
