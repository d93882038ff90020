Partial Public Class Invoice

#Region "Members"

    ''' <summary>
    ''' One copy shared by every Invoice instance and every request.
    ''' </summary>
    Private Shared dtBillDefaults As DataTable

    <ThreadStatic()> Private Shared strSQL As String

    'Declare this as a property of the invoice class or as a
    'local variable in the create invoice procedure
    Private Shared iTotal As Double

#End Region

End Class
