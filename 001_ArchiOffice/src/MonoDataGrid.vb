''' <summary>
''' Not part of the product: a DataGrid for Mono 6.8, whose DataGrid.LoadViewState reads the control
''' style from the wrong slot of its saved state (slot 9 is saved as the style, read back as the
''' data-source columns), so a grid with a width, CSS class or other style set fails on every
''' postback with InvalidCastException. This one keeps the style beside the base state. Markup maps
''' asp:DataGrid to it; the pages' fields stay DataGrid.
''' </summary>
Public Class MonoDataGrid
    Inherits DataGrid

    Protected Overrides Function SaveViewState() As Object
        Dim state As Object() = TryCast(MyBase.SaveViewState(), Object())
        If state Is Nothing OrElse state.Length < 10 OrElse state(9) Is Nothing Then Return state
        Dim style As Object = state(9)
        state(9) = Nothing
        Return New Pair(state, style)
    End Function

    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        Dim saved As Pair = TryCast(savedState, Pair)
        If saved Is Nothing Then
            MyBase.LoadViewState(savedState)
        Else
            MyBase.LoadViewState(saved.First)
            CType(ControlStyle, IStateManager).LoadViewState(saved.Second)
        End If
    End Sub
End Class
