''' <summary>
''' Slots of the security arrays that gf_getSecurity builds (one per privilege of the module, in
''' code order) as the pages name them.
''' </summary>
Public Class AppEnum
    ''' <summary>Session("NotesSec"): the Notes privileges in code order.</summary>
    Public Enum NotesSecurity
        Noteedit = 7
        Noteview = 10
    End Enum
End Class

''' <summary>Session("ProjectSec"): the Projects privileges in code order (the task rights).</summary>
Public Enum eProjectSec
    AddTasks = 11
    Delete = 15
    CheckLists = 22
End Enum
