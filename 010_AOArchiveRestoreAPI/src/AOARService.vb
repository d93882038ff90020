Imports ArchiOfficeArchiveRestore.Archiverestore
Imports EvvaNex.Encryption
Imports System.Web
Imports System.Runtime.Serialization
Imports System.ServiceModel.Channels

Public Class AOARService
    Implements AOArchiveRestoreAPI.IAOARService

    ''' <summary>
    ''' Reads pParam by position: 0 picks archive ("1") or restore, 1 picks project ("Project") or
    ''' client scope, 2 is the ID list and 4 is the ID passed on, while index 3 is never read. Only
    ''' StatusMessage of the returned Start is filled, with the string the chosen archive or restore
    ''' call returns.
    ''' </summary>
    Public Function Start(ByVal pParam As ArrayList, ByVal sTokenID As String) As Start Implements IAOARService.Start
        Dim oArchiveRestore As New ArchiOfficeArchiveRestore.ArchiveRestore
        Dim _objStart As New Start
        Dim pID As Object
        Dim pType, pTypeBy As Object
        ' Late-bound: element 2 must expose Length, or this throws before anything else runs; an
        ' empty list gives an upper bound of -1 and so an empty array.
        Dim _pArray(pParam(2).Length - 1) As String

        pType = pParam(0)
        pTypeBy = pParam(1)
        pID = pParam(4)
        ' Copies each list element into a String array, since the ArchiveRestore calls take
        ' String() and not the raw deserialized element.
        For i As Integer = 0 To _pArray.Length - 1
            _pArray(i) = pParam(2)(i)
        Next

        Dim jString As String = ""

        ' The token is resolved first, so a bad token raises ArgumentException before any status
        ' value is written.
        oArchiveRestore.ConnectionString = ValidateToken(sTokenID, True)

        ' Late-bound Object comparison: only "1" means archive, and every other value, including
        ' empty, takes the restore branch.
        If pType = "1" Then
            oArchiveRestore.SetStatus("", "ArchiveRestoreStatusMessage", "Archiving data, please wait.")
        Else
            oArchiveRestore.SetStatus("", "ArchiveRestoreStatusMessage", "Restoring data, please wait.")
        End If
        ' The status message is written before CreateDB, and the InProgress status and start time
        ' after it, all before the long archive or restore call, so pollers see progress while it
        ' runs.
        oArchiveRestore.CreateDB()

        oArchiveRestore.SetStatus("", "ArchiveRestoreStatus", "InProgress")
        oArchiveRestore.SetStatus("", "ArchiveRestoreStartDateTime", Date.Now.ToString)

        If pType = "1" Then
            ' Archiving
            If pTypeBy = "Project" Then
                jString = oArchiveRestore.ArchiveByProject(_pArray, pID)
            Else
                jString = oArchiveRestore.ArchiveByClient(_pArray, pID)
            End If
        Else
            ' Restoring
            If pTypeBy = "Project" Then
                jString = oArchiveRestore.RestoreByProject(_pArray, pID)
            Else
                jString = oArchiveRestore.RestoreByClient(_pArray, pID)
            End If
        End If

        _objStart.StatusMessage = jString

        Return _objStart

    End Function

    ''' <summary>
    ''' Returns the ArchiveRestoreStatusMessage value that Start and SetStatus write, read through
    ''' the same token-derived connection string.
    ''' </summary>
    Public Function GetStatus(ByVal sTokenID As String) As GetStatus Implements IAOARService.GetStatus
        Dim oArchiveRestore As New ArchiOfficeArchiveRestore.ArchiveRestore
        oArchiveRestore.ConnectionString = ValidateToken(sTokenID, True)
        Dim _objGetStatus As New GetStatus
        _objGetStatus.StatusMessage = oArchiveRestore.GetStatus("", "ArchiveRestoreStatusMessage", "", "String")
        Return _objGetStatus
    End Function

    Public Function CheckStatus(ByVal sTokenID As String) As CheckStatus Implements IAOARService.CheckStatus
        Dim oArchiveRestore As New ArchiOfficeArchiveRestore.ArchiveRestore
        oArchiveRestore.ConnectionString = ValidateToken(sTokenID, True)
        Dim _objCheckStatus As New CheckStatus
        _objCheckStatus.StatusMessage = oArchiveRestore.CheckStatus()
        Return _objCheckStatus
    End Function

    ''' <summary>
    ''' Overwrites the same ArchiveRestoreStatusMessage value that Start sets and GetStatus returns.
    ''' </summary>
    Public Sub SetStatus(ByVal pMsg As String, ByVal sTokenID As String) Implements IAOARService.SetStatus
        Dim oArchiveRestore As New ArchiOfficeArchiveRestore.ArchiveRestore
        oArchiveRestore.ConnectionString = ValidateToken(sTokenID, True)
        oArchiveRestore.SetStatus("", "ArchiveRestoreStatusMessage", pMsg)
        ' The reply has no body; Mono fails writing an empty one unless it is suppressed.
        WebOperationContext.Current.OutgoingResponse.SuppressEntityBody = True
    End Sub

    ''' <summary>
    ''' A token is four encrypted parts joined by "|]": server, database, user and password, in that
    ''' order. For example "A|]B|]C|]D" splits into A, B, C and D, and any segments after the fourth
    ''' are ignored. Fewer than four segments, or a failed decode or decrypt, surfaces as
    ''' ArgumentException with the cause kept as the inner exception.
    ''' </summary>
    Private Function ValidateToken(ByVal pTokenID As String, Optional ByVal pDecode As Boolean = True) As String
        Dim _server As String = String.Empty
        Dim _database As String = String.Empty
        Dim _pwd As String = String.Empty
        Dim _usr As String = String.Empty
        Dim _arData As String()
        Try
            If pDecode = True Then
                pTokenID = HttpUtility.UrlDecode(pTokenID, System.Text.Encoding.UTF8)
            End If
            _arData = pTokenID.Split(New String() {"|]"}, StringSplitOptions.None)
            _server = EvvaNex.Encryption.DecryptData(_arData(0))
            _database = EvvaNex.Encryption.DecryptData(_arData(1))
            _usr = EvvaNex.Encryption.DecryptData(_arData(2))
            _pwd = EvvaNex.Encryption.DecryptData(_arData(3))
        Catch ex As Exception
            Throw New ArgumentException("Invalid token.", "pTokenID", ex)
        End Try
        ' The builder quotes each value as needed, so a ';' or '=' inside a decrypted part stays
        ' within that key's value instead of starting a new key.
        Dim _builder As New System.Data.Common.DbConnectionStringBuilder()
        _builder("Data Source") = _server
        _builder("Initial Catalog") = _database
        _builder("User ID") = _usr
        _builder("Password") = _pwd
        ValidateToken = _builder.ConnectionString
    End Function

End Class

''' <summary>
''' Only the exact, case-sensitive string "text/javascript" maps to Json, so a value with
''' parameters, such as "text/javascript; charset=utf-8", falls to Default.
''' </summary>
Public Class JsonContentTypeMapper
    Inherits WebContentTypeMapper

    Public Overrides Function GetMessageFormatForContentType(ByVal contentType As String) As WebContentFormat
        If contentType = "text/javascript" Then
            Return WebContentFormat.Json
        Else
            Return WebContentFormat.Default
        End If
    End Function
End Class

''' <summary>
''' Serialized under the contract name ValidateUser rather than Start. The service fills only
''' StatusMessage, and the other members go out with their default values.
''' </summary>
<DataContract(Name:="ValidateUser")> _
Public Class Start
    <DataMember()> _
    Public pType As String
    <DataMember()> _
    Public pTypeBy As String
    <DataMember()> _
    Public pListIDs As String()
    <DataMember()> _
    Public StatusMessage As String

End Class

Public Class GetStatus
    <DataMember()> _
    Public StatusMessage As String
End Class

Public Class CheckStatus
    <DataMember()> _
    Public StatusMessage As String
End Class
