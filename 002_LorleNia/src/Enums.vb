Public Enum BoState
    ''' <summary>
    ''' Brackets allow the keyword New as a member name.
    ''' </summary>
    [New]
    [Old]
    Dirty
    Deleted

End Enum

#Region "Sync-related Enum"
Public Enum UserSync
    contact
    ''' <summary>
    ''' Brackets allow the keyword Event as a member name.
    ''' </summary>
    [event]
    email
End Enum
#End Region
