Imports System.Data.SqlClient

''' <summary>
''' Collects one workflow step for a linked record and saves it through mdlGlobal on the connection
''' supplied at construction.
''' </summary>
Public Class WorkFlow
    Private _linkedRecordID As String
    Private _entryType As Integer
    Private _workFlowAction As Integer
    Private _actionBy As String = String.Empty
    Private _sentTo As String
    Private _notes As String = String.Empty
    Private _workFlowType As String
    Private _Connection As SqlClient.SqlConnection = Nothing
    Private _employeeID As String
    Public Property LinkedRecordID() As String
        Get
            Return _linkedRecordID
        End Get
        Set(ByVal value As String)
            _linkedRecordID = value
        End Set
    End Property

    Public Property EntryType() As Integer
        Get
            Return _entryType
        End Get
        Set(ByVal value As Integer)
            _entryType = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as an Integer but exposed as text. The setter uses CInt, so a non-numeric string
    ''' throws, while "3" stores 3 and reads back as "3".
    ''' </summary>
    Public Property WorkFlowAction() As String
        Get
            Return CStr(_workFlowAction)
        End Get
        Set(ByVal value As String)
            _workFlowAction = CInt(value)
        End Set
    End Property

    Public Property ActionBy() As String
        Get
            Return _actionBy
        End Get
        Set(ByVal value As String)
            _actionBy = value
        End Set
    End Property

    Public Property SentTo() As String
        Get
            Return _sentTo
        End Get
        Set(ByVal value As String)
            _sentTo = value
        End Set
    End Property

    Public Property Notes() As String
        Get
            Return _notes
        End Get
        Set(ByVal value As String)
            _notes = value
        End Set
    End Property

    Public Property WorkFlowType() As String
        Get
            Return _workFlowType
        End Get
        Set(ByVal value As String)
            _workFlowType = value
        End Set
    End Property

    Public Property EmployeeID() As String
        Get
            Return _employeeID
        End Get
        Set(ByVal value As String)
            _employeeID = value
        End Set
    End Property

    Sub New(ByVal Connection As SqlConnection)
        _Connection = Connection
    End Sub
    ''' <summary>
    ''' Reports the outcome as a string instead of throwing: "Success", or an error message that
    ''' includes ex.Message from any failure. It first resolves the recipient, then writes the
    ''' workflow row, and updates the entry from the workflow only after the write returns True.
    ''' </summary>
    Public Function SaveWorkflow() As String
        Try

            ' A null or empty recipient falls back to the manager placeholder, which the next step
            ' then resolves.
            If String.IsNullOrEmpty(_sentTo) Then

                _sentTo = "[[My Manager]]"

            End If

            ' Replaces each of the three bracketed placeholders with an id looked up from the
            ' employee, the record and the entry type. Any other value is passed through
            ' unchanged.
            If _sentTo.Equals("[[My Manager]]") Or _sentTo.Equals("[[Client Manager]]") Or _sentTo.Equals("[[Project Manager]]") Then
                _sentTo = mdlGlobal.gp_GetSubmitToID(_sentTo, _employeeID, _linkedRecordID, CStr(_entryType), _Connection)
            End If
            ' The actor passed here is _employeeID. The Nothing, "" and -1 arguments fill the
            ' remaining positions of the call.
            If mdlGlobal.gf_WriteToWorkFlow(_linkedRecordID, _entryType, _workFlowAction, _employeeID, _sentTo, _notes, _workFlowType, Nothing, Nothing, "", -1, Nothing, _Connection) Then
                ' Runs only after a successful write, and its return value does not change the
                ' result.
                mdlGlobal.gf_UpdateTEELFromWorkFlow(_linkedRecordID, CStr(_entryType), _workFlowAction, _sentTo, _Connection)
                SaveWorkflow = "Success"
            Else
                SaveWorkflow = "Error in inserting data in WorkFlow"
            End If
        Catch ex As Exception
            SaveWorkflow = "Error in inserting data in WorkFlow. Error: " & ex.Message
        End Try

    End Function
End Class
