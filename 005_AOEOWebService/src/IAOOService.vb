Imports System.ServiceModel
Imports System.Xml.Serialization
Imports System.ServiceModel.Web
Imports System.IO

''' <summary>
''' WCF contract exposed as plain HTTP. WebGet and WebInvoke map each operation to a URI, and each
''' {name} in a UriTemplate binds to the method parameter of that name. The empty Namespace keeps
''' contract names out of the default service namespace.
''' </summary>
<ServiceContract([Namespace]:="")>
Public Interface IAOOService
    ''' <summary>
    ''' Query values arrive as strings. An absent query variable binds as Nothing, because the VB
    ''' Optional defaults apply only when .NET code calls the interface directly. The ValidateUser
    ''' result is written as JSON.
    ''' </summary>
    <WebGet(UriTemplate:="ValidateUser?uid={pUserID}&pwd={pPassword}&baseurl={pBaseUrl}&datafileID={pDataFileID}", ResponseFormat:=WebMessageFormat.Json)>
    <OperationContract()>
    Function ValidateUser(pUserID As String, pPassword As String, Optional pBaseUrl As String = "", Optional pDataFileID As String = "") As ValidateUser

    ''' <summary>
    ''' Registers ProjectJobCodeData with the serializer for this operation, so list elements of
    ''' that type can be written to JSON.
    ''' </summary>
    <ServiceKnownType(GetType(ProjectJobCodeData))>
    <WebGet(UriTemplate:="GetProjectJobCodeList?tokenid={pTokenID}&empid={pUserId}&lastupdated={pLastUpdated}&pwhereclause={pWhereClause}&ProjectID={pProjectID}&phaseid={pPhaseId}", ResponseFormat:=WebMessageFormat.Json)>
    <OperationContract()>
    Function GetProjectJobCodeList(pTokenID As String, pUserId As String, pLastUpdated As String, pProjectID As String, pPhaseId As String, Optional pWhereClause As String = "") As List(Of ProjectJobCodeData)

    <WebGet(UriTemplate:="GetExpenseList?tokenid={pTokenID}&empid={pEmployeeID}&lastupdated={pLastUpdated}&pwhereclause={pWhereClause}&ProjectID={pProjectID}", ResponseFormat:=WebMessageFormat.Json)>
    <OperationContract()>
    Function GetExpenseList(pTokenID As String, pEmployeeID As String, pLastUpdated As String, Optional pProjectID As String = "", Optional pWhereClause As String = "") As List(Of ExpenseData)

    <WebGet(UriTemplate:="GetProjectList?tokenid={pTokenID}&empid={pEmployeeID}&lastupdated={pLastUpdated}&pwhereclause={pWhereClause}", ResponseFormat:=WebMessageFormat.Json)>
    <OperationContract()>
    Function GetProjectList(pTokenID As String, pEmployeeID As String, pLastUpdated As String, Optional pWhereClause As String = "") As List(Of ProjectData)

    <WebGet(UriTemplate:="GetProjectPhasesList?tokenid={pTokenID}&projid={pProjectID}&lastupdated={pLastUpdated}&pwhereclause={pWhereClause}", ResponseFormat:=WebMessageFormat.Json)>
    <OperationContract()>
    Function GetProjectPhasesList(pTokenID As String, pProjectID As String, pLastUpdated As String, Optional pWhereClause As String = "") As List(Of ProjectPhasesData)

    <ServiceKnownType(GetType(ProjectTasksData))>
    <WebGet(UriTemplate:="GetProjectTasksList?tokenid={pTokenID}&empid={pUserId}&lastupdated={pLastUpdated}&pwhereclause={pWhereClause}&ProjectID={pProjectID}&phaseid={pPhaseId}", ResponseFormat:=WebMessageFormat.Json)>
    <OperationContract()>
    Function GetProjectTasksList(pTokenID As String, pUserId As String, pLastUpdated As String, pProjectID As String, pPhaseId As String, Optional pWhereClause As String = "") As List(Of ProjectTasksData)

    <WebGet(UriTemplate:="GetEmployeeList?tokenid={pTokenID}&empid={pEmployeeID}&lastupdated={pLastUpdated}&pwhereclause={pWhereClause}", ResponseFormat:=WebMessageFormat.Json)>
    <OperationContract()>
    Function GetEmployeeList(pTokenID As String, pEmployeeID As String, pLastUpdated As String, Optional pWhereClause As String = "") As List(Of EmployeeData)

    <WebGet(UriTemplate:="GetTimeEntry?tokenid={pTokenID}&empid={pEmployeeID}&lastupdated={pLastUpdated}&pwhereclause={pWhereClause}", ResponseFormat:=WebMessageFormat.Json)>
    <OperationContract()>
    Function GetTimeEntry(pTokenID As String, pEmployeeID As String, pLastUpdated As String, Optional pWhereClause As String = "") As List(Of TimeEntryData)

    <WebGet(UriTemplate:="GetExpenseLog?tokenid={pTokenID}&empid={pEmployeeID}&lastupdated={pLastUpdated}&pwhereclause={pWhereClause}", ResponseFormat:=WebMessageFormat.Json)>
    <OperationContract()>
    Function GetExpenseLog(pTokenID As String, pEmployeeID As String, pLastUpdated As String, Optional pWhereClause As String = "") As List(Of ExpenseLogData)

    ''' <summary>
    ''' POST operation. pTimeEntryList is the only parameter not named in the UriTemplate, so it is
    ''' read from the JSON request body, while the token and employee ID come from the query string.
    ''' </summary>
    <WebInvoke(Method:="POST", RequestFormat:=WebMessageFormat.Json, ResponseFormat:=WebMessageFormat.Json, UriTemplate:="SaveTimeEntryData?tokenid={pTokenID}&empid={pEmployeeID}")>
    <OperationContract()>
    Function SaveTimeEntryData(ByVal pTokenID As String, ByVal pEmployeeID As String, ByVal pTimeEntryList As List(Of SaveTimeEntry)) As List(Of ReturnStatus)

    <WebInvoke(Method:="POST", RequestFormat:=WebMessageFormat.Json, ResponseFormat:=WebMessageFormat.Json, UriTemplate:="SaveExpenseEntryData?tokenid={pTokenID}&empid={pEmployeeID}&baseurl={pBaseUrl}")>
    <OperationContract()>
    Function SaveExpenseEntryData(ByVal pTokenID As String, ByVal pEmployeeID As String, ByVal pBaseUrl As String, ByVal pExpenseEntryList As List(Of SaveExpenseEntry)) As List(Of ReturnStatus)

    ''' <summary>
    ''' The whole JSON body becomes one AccountData, and the template carries no query variables, so
    ''' no token is passed for this operation.
    ''' </summary>
    <WebInvoke(Method:="POST", RequestFormat:=WebMessageFormat.Json, ResponseFormat:=WebMessageFormat.Json, UriTemplate:="CreateNewAccount")>
    <OperationContract()>
    Function CreateNewAccount(ByVal pAccount As AccountData) As ReturnStatus

    ''' <summary>
    ''' The Stream parameter receives the raw request body unparsed, which is why no RequestFormat
    ''' is given. pEntryType is converted from the query text to Integer before the method runs, so
    ''' a non-numeric value fails the request.
    ''' </summary>
    <WebInvoke(Method:="POST", UriTemplate:="UploadFile?tokenid={pTokenID}&empid={pEmployeeID}&fileName={pfileName}&linkedRecordID={plinkedRecordID}&entryType={pEntryType}&baseurl={pBaseUrl}", ResponseFormat:=WebMessageFormat.Json)>
    <OperationContract()>
    Function UploadFile(ByVal pTokenID As String, ByVal pEmployeeID As String, ByVal pfileName As String, ByVal plinkedRecordID As String, ByVal pEntryType As Integer, ByVal pBaseUrl As String, imageStream As Stream) As ReturnStatus

    ''' <summary>
    ''' The returned Stream is written directly as the response body instead of being serialized as
    ''' JSON.
    ''' </summary>
    <WebGet(UriTemplate:="DownloadFile?tokenid={pTokenID}&empid={pEmployeeID}&linkedID={pLinkedFileID}&baseurl={pBaseUrl}")>
    <OperationContract()>
    Function DownloadFile(ByVal pTokenID As String, ByVal pEmployeeID As String, ByVal pLinkedFileID As String, ByVal pBaseUrl As String) As Stream

    <WebGet(UriTemplate:="GetLinkedFiles?tokenid={pTokenID}&empid={pEmployeeID}&linkedRecordID={plinkedRecordID}", ResponseFormat:=WebMessageFormat.Json)>
    <OperationContract()>
    Function GetLinkedFiles(pTokenID As String, pEmployeeID As String, plinkedRecordID As String) As List(Of LinkedFile)

    ''' <summary>
    ''' pOperation is converted from the query string to Integer, the same as pEntryType in
    ''' UploadFile.
    ''' </summary>
    <WebGet(UriTemplate:="SaveLinkedFiles?tokenid={pTokenID}&empid={pEmployeeID}&linkedID={pLinkedFileID}&operation={pOperation}", ResponseFormat:=WebMessageFormat.Json)>
    <OperationContract()>
    Function SaveLinkedFiles(ByVal pTokenID As String, ByVal pEmployeeID As String, ByVal pLinkedFileID As String, ByVal pOperation As Integer) As List(Of ReturnStatus)

    <WebInvoke(Method:="POST", RequestFormat:=WebMessageFormat.Json, ResponseFormat:=WebMessageFormat.Json, UriTemplate:="SaveSubmitalInfo?tokenid={pTokenID}&empid={pEmployeeID}")>
    <OperationContract()>
    Function SaveSubmitalInfo(ByVal pTokenID As String, ByVal pEmployeeID As String, ByVal pWorkFlowList As List(Of WorkFlowData)) As List(Of ReturnStatus)

    ''' <summary>
    ''' Takes no parameters and answers with a raw Stream body, like DownloadFile.
    ''' </summary>
    <WebGet(UriTemplate:="GetVersion")>
    <OperationContract()>
    Function GetVersion() As Stream

    ''' <summary>
    ''' pDefaultValue is passed along with pParamID, and the result comes back as a list of
    ''' ReturnStatus.
    ''' </summary>
    <WebGet(UriTemplate:="GetGlobalSettings?tokenid={pTokenID}&paramID={pParamID}&defaultValue={pDefaultValue}", ResponseFormat:=WebMessageFormat.Json)>
    <OperationContract()>
    Function GetGlobalSettings(pTokenID As String, pParamID As String, pDefaultValue As String) As List(Of ReturnStatus)
End Interface
