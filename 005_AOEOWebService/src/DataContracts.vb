' Data contracts of IAOOService, as AOOService fills and reads them.

''' <summary>Answer of ValidateUser: the token the other operations take, the user's ID and the status.</summary>
<DataContract([Namespace]:="")>
Public Class ValidateUser
    ''' <summary>
    ''' Each member keeps its property name as its wire name, in an empty XML namespace, so renaming
    ''' a property breaks any client that reads or sends that name.
    ''' </summary>
    <DataMember()> Public Property UserID As String
    <DataMember()> Public Property EmployeeID As String
    ''' <summary>
    ''' When this token comes back in a query string, WebHttpQueryBehavior binds it again from the
    ''' raw query, since an escaped "=" in its Base64 parts would otherwise cut the value short
    ''' under Mono.
    ''' </summary>
    <DataMember()> Public Property TokenString As String
    <DataMember()> Public Property StatusMessage As String
End Class

''' <summary>One job code of a project phase (GetProjectJobCodeList).</summary>
<DataContract([Namespace]:="")>
Public Class ProjectJobCodeData
    <DataMember()> Public Property ProjectJobCodeID As String
    <DataMember()> Public Property ProjectJobCodeName As String
    <DataMember()> Public Property ProjectJobCodeNameAll As String
    <DataMember()> Public Property PhaseID As String
    <DataMember()> Public Property PhaseName As String
    ''' <summary>
    ''' Each list item carries its own Message member, and the contract has no separate list-level
    ''' status field.
    ''' </summary>
    <DataMember()> Public Property Message As String
End Class

''' <summary>One pending task of an active project (GetProjectTasksList).</summary>
<DataContract([Namespace]:="")>
Public Class ProjectTasksData
    <DataMember()> Public Property TaskID As String
    <DataMember()> Public Property TaskName As String
    <DataMember()> Public Property TaskNameAll As String
    <DataMember()> Public Property PhaseID As String
    <DataMember()> Public Property ProjectID As String
    <DataMember()> Public Property ProjectName As String
    <DataMember()> Public Property Message As String
End Class

''' <summary>One expense account code (GetExpenseList).</summary>
<DataContract([Namespace]:="")>
Public Class ExpenseData
    <DataMember()> Public Property Exp_ID As String
    <DataMember()> Public Property ExpID As String
    <DataMember()> Public Property ExpDesc As String
    <DataMember()> Public Property Message As String
End Class

''' <summary>One active project the employee is a member of (GetProjectList).</summary>
<DataContract([Namespace]:="")>
Public Class ProjectData
    <DataMember()> Public Property ProjID As String
    <DataMember()> Public Property ProjName As String
    <DataMember()> Public Property ClientID As String
    ''' <summary>
    ''' An Integer rather than a Boolean, so JSON clients receive a number here. Changing the type
    ''' to Boolean would change the wire format.
    ''' </summary>
    <DataMember()> Public Property IsTEProj As Integer
    <DataMember()> Public Property IsELProj As Integer
    <DataMember()> Public Property ProjStreet As String
    <DataMember()> Public Property ProjZip As String
    <DataMember()> Public Property UseTasksForTime As Integer
    <DataMember()> Public Property Message As String
End Class

''' <summary>One phase of a project (GetProjectPhasesList).</summary>
<DataContract([Namespace]:="")>
Public Class ProjectPhasesData
    <DataMember()> Public Property PhaseID As String
    <DataMember()> Public Property PhaseName As String
    <DataMember()> Public Property PhaseNameAll As String
    <DataMember()> Public Property ParentPhaseID As String
    <DataMember()> Public Property ProjectID As String
    <DataMember()> Public Property ProjectName As String
    <DataMember()> Public Property Message As String
End Class

''' <summary>One active employee (GetEmployeeList).</summary>
<DataContract([Namespace]:="")>
Public Class EmployeeData
    <DataMember()> Public Property EmpID As String
    <DataMember()> Public Property EmpLName As String
    <DataMember()> Public Property EmpFName As String
    ''' <summary>
    ''' Decimal keeps the rate in base ten on the server, with no binary rounding before it is
    ''' serialized.
    ''' </summary>
    <DataMember()> Public Property EmpBillRate As Decimal
    <DataMember()> Public Property EmpCostRate As Decimal
    <DataMember()> Public Property Message As String
End Class

''' <summary>One time slip (GetTimeEntry).</summary>
<DataContract([Namespace]:="")>
Public Class TimeEntryData
    ''' <summary>
    ''' A Guid member is written as its string form in both XML and JSON answers.
    ''' </summary>
    <DataMember()> Public Property TEID As Guid
    <DataMember()> Public Property EmployeeID As String
    <DataMember()> Public Property Employee_ID As String
    <DataMember()> Public Property ProjectID As String
    <DataMember()> Public Property Project_ID As String
    <DataMember()> Public Property phase_id As String
    <DataMember()> Public Property phase_name As String
    <DataMember()> Public Property job_code_id As String
    <DataMember()> Public Property job_code_name As String
    <DataMember()> Public Property task_id As String
    <DataMember()> Public Property task As String
    <DataMember()> Public Property TEHours As Decimal
    <DataMember()> Public Property TEDescription As String
    ''' <summary>
    ''' In JSON, WCF writes a Date in its /Date(...)/ form rather than ISO 8601, and the value's
    ''' Kind decides whether an offset is added.
    ''' </summary>
    <DataMember()> Public Property TEDate As Date
    <DataMember()> Public Property TEBillStatus As String
    <DataMember()> Public Property IsApproved As Integer
    <DataMember()> Public Property TEMemo As String
    <DataMember()> Public Property TEApprovedBy As String
    <DataMember()> Public Property TERequireApproval As Integer
    <DataMember()> Public Property TEUseTasks As Integer
    ''' <summary>
    ''' A plain Boolean in the answer, whereas SaveTimeEntry takes the same flag as Nullable(Of
    ''' Boolean).
    ''' </summary>
    <DataMember()> Public Property TECharge As Boolean
    <DataMember()> Public Property Message As String
End Class

''' <summary>One expense slip (GetExpenseLog).</summary>
<DataContract([Namespace]:="")>
Public Class ExpenseLogData
    <DataMember()> Public Property ELID As Guid
    <DataMember()> Public Property EmployeeID As String
    <DataMember()> Public Property Employee_ID As String
    <DataMember()> Public Property ProjectID As String
    <DataMember()> Public Property Project_ID As String
    <DataMember()> Public Property phase_id As String
    <DataMember()> Public Property phase_name As String
    <DataMember()> Public Property job_code_id As String
    <DataMember()> Public Property job_code_name As String
    <DataMember()> Public Property task_id As String
    <DataMember()> Public Property task As String
    ''' <summary>
    ''' ExpID and Exp_ID are separate members, as in ExpenseData. SaveExpenseEntry sends only
    ''' Exp_ID.
    ''' </summary>
    <DataMember()> Public Property ExpID As String
    <DataMember()> Public Property Exp_ID As String
    <DataMember()> Public Property ELDescription As String
    <DataMember()> Public Property ELDate As Date
    <DataMember()> Public Property ELBillStatus As String
    <DataMember()> Public Property ELMemo As String
    ''' <summary>
    ''' An Integer rather than a Boolean. The files themselves come from GetLinkedFiles.
    ''' </summary>
    <DataMember()> Public Property HasLinkedFiles As Integer
    <DataMember()> Public Property ELApprovedBy As String
    <DataMember()> Public Property EmployeeReimbursable As Boolean
    <DataMember()> Public Property ClientNonReimbursable As Boolean
    <DataMember()> Public Property Quantity As Decimal
    <DataMember()> Public Property Rate As Decimal
    <DataMember()> Public Property CostRate As Decimal
    <DataMember()> Public Property ExtPrice As Decimal
    <DataMember()> Public Property TECharge As Boolean
    <DataMember()> Public Property IsApproved As Integer
    <DataMember()> Public Property Message As String
End Class

''' <summary>A time slip the client sends to SaveTimeEntryData: inserted when its TEID is new, else updated; deleted when ToBeDeleted.</summary>
<DataContract([Namespace]:="")>
Public Class SaveTimeEntry
    ''' <summary>
    ''' No member sets IsRequired, so a request body that leaves one out still deserializes, and
    ''' that member keeps its type's default value.
    ''' </summary>
    <DataMember()> Public Property TEID As Guid
    ''' <summary>
    ''' The read contracts have ID pairs such as ProjectID and Project_ID, but this one has only the
    ''' underscored member and no employee ID. With no Order set, XML requests must list members in
    ''' the serializer's alphabetical order, and elements out of place are skipped; JSON bodies are
    ''' not bound by order.
    ''' </summary>
    <DataMember()> Public Property Project_ID As String
    <DataMember()> Public Property phase_id As String
    <DataMember()> Public Property job_code_id As String
    <DataMember()> Public Property task_id As String
    <DataMember()> Public Property TEHours As Decimal
    <DataMember()> Public Property TEDescription As String
    <DataMember()> Public Property TEDate As Date
    <DataMember()> Public Property TEMemo As String
    ''' <summary>
    ''' Nullable lets the client leave out the flag or send null, which arrives as Nothing and can
    ''' be told apart from False.
    ''' </summary>
    <DataMember()> Public Property TECharge As Nullable(Of Boolean)
    ''' <summary>
    ''' When absent, this deserializes as False.
    ''' </summary>
    <DataMember()> Public Property ToBeDeleted As Boolean
End Class

''' <summary>An expense slip the client sends to SaveExpenseEntryData: inserted when its ELID is new, else updated; deleted when ToBeDeleted.</summary>
<DataContract([Namespace]:="")>
Public Class SaveExpenseEntry
    <DataMember()> Public Property ELID As Guid
    <DataMember()> Public Property Project_ID As String
    <DataMember()> Public Property phase_id As String
    <DataMember()> Public Property job_code_id As String
    <DataMember()> Public Property task_id As String
    <DataMember()> Public Property Exp_ID As String
    <DataMember()> Public Property Quantity As Decimal
    ''' <summary>
    ''' Rate may be left out or sent as null, unlike Quantity, which deserializes to 0 when missing.
    ''' </summary>
    <DataMember()> Public Property Rate As Nullable(Of Decimal)
    <DataMember()> Public Property ELDescription As String
    <DataMember()> Public Property ELDate As Date
    <DataMember()> Public Property ELMemo As String
    <DataMember()> Public Property EmployeeReimbursable As Boolean
    <DataMember()> Public Property ClientNonReimbursable As Boolean
    ''' <summary>
    ''' Nullable for the same reason as in SaveTimeEntry: a missing flag arrives as Nothing, not
    ''' False.
    ''' </summary>
    <DataMember()> Public Property TECharge As Nullable(Of Boolean)
    <DataMember()> Public Property ToBeDeleted As Boolean
End Class

''' <summary>Outcome of one save, upload or setting read: the record's ID and a message.</summary>
<DataContract([Namespace]:="")>
Public Class ReturnStatus
    ''' <summary>
    ''' This contract is shared by saves, uploads and setting reads, so changing its shape changes
    ''' the answer of all of them.
    ''' </summary>
    <DataMember()> Public Property ID As Guid
    <DataMember()> Public Property Message As String
End Class

''' <summary>A new user account for CreateNewAccount: logon, password and name.</summary>
<DataContract([Namespace]:="")>
Public Class AccountData
    <DataMember()> Public Property UserID As String
    <DataMember()> Public Property Password As String
    <DataMember()> Public Property FirstName As String
    <DataMember()> Public Property LastName As String
    <DataMember()> Public Property Email As String
End Class

''' <summary>A receipt file linked to a slip (GetLinkedFiles); LinkedFileID is the slip's ID.</summary>
<DataContract([Namespace]:="")>
Public Class LinkedFile
    ''' <summary>
    ''' Holds the slip's ID as a String, whereas TimeEntryData and ExpenseLogData carry theirs as
    ''' Guid, so a caller matching them must convert one side.
    ''' </summary>
    <DataMember()> Public Property LinkedFileID As String
    <DataMember()> Public Property Description As String
    <DataMember()> Public Property Message As String
End Class

''' <summary>One submittal step (SaveSubmitalInfo) for a slip; EntryType 1 time, 2 expense; WorkFlowAction 1 submitted, 2 approved, 3 rejected.</summary>
<DataContract([Namespace]:="")>
Public Class WorkFlowData
    <DataMember()> Public Property LinkedRecordID As String
    ''' <summary>
    ''' EntryType is an Integer while WorkFlowAction is a String, so in JSON the action code travels
    ''' as a quoted string and the entry type as a bare number.
    ''' </summary>
    <DataMember()> Public Property EntryType As Integer
    <DataMember()> Public Property WorkFlowAction As String
    <DataMember()> Public Property SentTo As String
    <DataMember()> Public Property Notes As String
    ''' <summary>
    ''' Like every member here, WorkFlowType is optional on the wire and stays Nothing when the
    ''' client leaves it out.
    ''' </summary>
    <DataMember()> Public Property WorkFlowType As String
End Class
