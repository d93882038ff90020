' Helper members of a session-aware HTTP handler. They turn contact name parts into a display
' string from a locale template, and insert or update contact communication rows such as phones
' and emails. They also write a comma-separated record back into the Contact table of the dsSync
' dataset, and build the key=value text of a control file for an AppleScript sync run on a Mac.
' The session values "cnGlobal" and "gs_ol_client" are shared state, along with dsSync and its
' adapter. Every method catches its own exceptions and reports them through fp_LogSyncError
' instead of throwing.
Imports System.Web.Script.Serialization
Imports System.IO
Imports System.Web
Imports System.Xml.Serialization
Imports System.Data.SqlClient
Imports System.Net.Mail
Imports System.Web.Mail
Imports System.Web.Script.Services
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Web.HttpServerUtility
Imports System.Globalization
Imports Jayrock.Json
Imports Jayrock.Json.Conversion

Partial Public Class AOAjax
    Implements System.Web.SessionState.IRequiresSessionState
    Implements System.Web.IHttpHandler

#Region " Declarations "

#End Region

#Region "Format Contact Name"

    ''' <summary>
    ''' Builds a display name by replacing tokens in the "contact_name_display_format" locale
    ''' preference with the given parts. For example, the template "{lastname}, {firstname}" with
    ''' last name "Lee" and first name "Ann" gives "Lee, Ann". With an empty first name it gives
    ''' "Lee, ", which the trim and comma cleanup below reduce to "Lee".
    ''' </summary>
    Private Function ff_FormatContactName(ByVal pFirstName As String, ByVal pLastName As String, ByVal pFirstInitial As String, ByVal pLastInitial As String, ByVal pMiddleInitial As String) As String
        Try
            Dim lsFormat As String = gf_GetPreferenceLocaleValue("contact_name_display_format")

            Dim lsResult As String = lsFormat
            ' Replace is case-sensitive, so the template must use exactly these lowercase tokens
            ' in braces. Tokens not in the template are simply not applied.
            lsResult = lsResult.Replace("{firstname}", pFirstName)
            lsResult = lsResult.Replace("{lastname}", pLastName)
            lsResult = lsResult.Replace("{first-initial}", pFirstInitial)
            lsResult = lsResult.Replace("{last-initial}", pLastInitial)
            lsResult = lsResult.Replace("{middle-initial}", pMiddleInitial)

            ' The trim comes first so that a comma left next to an empty part sits at the very
            ' start or end of the string, where the checks below can see it.
            lsResult = lsResult.Trim()
            ' Only one comma is stripped, either leading or trailing but not both. The text is not
            ' trimmed again, so ", Ann" (empty last name) becomes " Ann" with its leading space
            ' kept.
            If lsResult.StartsWith(",") Then
                lsResult = lsResult.Substring(1)
            ElseIf lsResult.EndsWith(",") Then
                lsResult = lsResult.Substring(0, lsResult.Length - 1)
            End If
            Return lsResult

        Catch ex As Exception
            ' On any exception the error is logged under the label "fp_FormatContactName", and the
            ' function returns Nothing.
            fp_LogSyncError(ex, "fp_FormatContactName", "", "", "")
        End Try
    End Function

#End Region

#Region "Common Functions/Utilities"

    ''' <summary>
    ''' Inserts one new communication row and returns the next sort position, so callers can feed
    ''' each result into the next call. Blank values are skipped without using up a number. For
    ''' example, with iSort 3 and value "555-1234" the row gets sort_order 3 and the function
    ''' returns 4. With value "  " nothing is written and 3 comes back.
    ''' </summary>
    Private Function ff_Save_Commuication(ByVal pCommuicationType As Guid, ByVal pValue As String, ByVal pSystemTypeID As Integer, ByVal pAddressID As Guid, ByVal pContactID As Guid, ByVal iSort As Integer, Optional ByVal pPhoneLabel As String = "") As Integer
        Try
            ' A value of Nothing makes Trim throw here. The Catch below logs it, and the function
            ' then returns 0.
            If pValue.Trim = "" Then
                Return iSort
            End If
            Dim lnContactCommunicationDetails As ContactCommunicationDetails = New ContactCommunicationDetails

            ' Every insert gets a fresh GUID, so repeated calls for the same contact and type
            ' still create separate rows.
            lnContactCommunicationDetails.communication_id = Guid.NewGuid
            lnContactCommunicationDetails.address_id = pAddressID
            lnContactCommunicationDetails.contact_id = pContactID
            Dim llCommunicationTypeId As String
            ' With no phone label, the caller's type is used as is. With a label, the type is
            ' looked up by description instead.
            If pPhoneLabel = "" Then
                lnContactCommunicationDetails.communication_type_id = pCommuicationType
            Else
                ' Matches the label case-insensitively against descriptions of types with
                ' system_type_id 1. Single quotes are doubled so the label fits inside the SQL
                ' string literal. The query uses the session connection "cnGlobal".
                llCommunicationTypeId = gf_ExecuteQueryScalar("SELECT communication_type_id FROM [pref_communication_types] WHERE UPPER(Description)='" & pPhoneLabel.ToUpper.Replace("'", "''") & "' AND system_type_id=1", HttpContext.Current.Session("cnGlobal"))
                ' An empty result means no type matched, so the caller's type is kept as the
                ' fallback.
                If llCommunicationTypeId <> "" Then
                    ' Guid.Parse throws if the stored id is not in GUID form, which ends in the
                    ' Catch below.
                    lnContactCommunicationDetails.communication_type_id = Guid.Parse(llCommunicationTypeId)
                Else
                    lnContactCommunicationDetails.communication_type_id = pCommuicationType
                End If
            End If

            ' Left cuts the value to at most 50 characters. Shorter values pass through unchanged.
            pValue = Left(pValue, 50)
            If pSystemTypeID = 1 OrElse pSystemTypeID = 2 OrElse pSystemTypeID = 6 Then
                lnContactCommunicationDetails.description = pValue
            Else
                lnContactCommunicationDetails.description = pValue
            End If

            ' Each row is stamped with the client id held in session key "gs_ol_client".
            lnContactCommunicationDetails.ol_client_id = HttpContext.Current.Session("gs_ol_client")
            lnContactCommunicationDetails.system_type_id = pSystemTypeID
            lnContactCommunicationDetails.sort_order = iSort
            lnContactCommunicationDetails.InsertCommunicatDetails()

            ' The counter only advances after the insert returns. If anything throws first, the
            ' Catch path returns 0 instead, and the caller's running counter restarts from 0.
            iSort += 1

            Return iSort
        Catch ex As Exception
            ' Failures are logged under the label "ff_SaveCommunication".
            fp_LogSyncError(ex, "ff_SaveCommunication", "", "", "")
        End Try
    End Function

    ''' <summary>
    ''' Writes new values over an existing communication row found by pCommunication_ID. Unlike the
    ''' save method it does not skip blank values. It never sets sort_order and returns iSort
    ''' unchanged, so existing ordering stays as stored.
    ''' </summary>
    Private Function ff_Update_Commuication(ByVal pCommuicationType As Guid, ByVal pValue As String, ByVal pSystemTypeID As Integer, ByVal pAddressID As Guid, ByVal pContactID As Guid, ByVal iSort As Integer, ByVal pCommunication_ID As Guid, Optional ByVal pPhoneLabel As String = "") As Integer
        Try
            ' The object is built with the existing id, and the id is set again just below before
            ' the update is written.
            Dim lnContactCommunicationDetails As ContactCommunicationDetails = New ContactCommunicationDetails(pCommunication_ID)

            lnContactCommunicationDetails.communication_id = pCommunication_ID
            lnContactCommunicationDetails.address_id = pAddressID
            lnContactCommunicationDetails.contact_id = pContactID
            Dim llCommunicationTypeId As String
            If pPhoneLabel = "" Then
                lnContactCommunicationDetails.communication_type_id = pCommuicationType
            Else
                ' Same label lookup as in the save method: a case-insensitive description match
                ' among system_type_id 1 types, falling back to the caller's type when nothing
                ' matches.
                llCommunicationTypeId = gf_ExecuteQueryScalar("SELECT communication_type_id FROM [pref_communication_types] WHERE UPPER(Description)='" & pPhoneLabel.ToUpper.Replace("'", "''") & "' AND system_type_id=1", HttpContext.Current.Session("cnGlobal"))
                If llCommunicationTypeId <> "" Then
                    lnContactCommunicationDetails.communication_type_id = Guid.Parse(llCommunicationTypeId)
                Else
                    lnContactCommunicationDetails.communication_type_id = pCommuicationType
                End If
            End If

            ' Values are cut to 50 characters, as on insert.
            pValue = Left(pValue, 50)
            If pSystemTypeID = 1 OrElse pSystemTypeID = 2 OrElse pSystemTypeID = 6 Then
                lnContactCommunicationDetails.description = pValue
            Else
                lnContactCommunicationDetails.description = pValue
            End If

            lnContactCommunicationDetails.ol_client_id = HttpContext.Current.Session("gs_ol_client")
            lnContactCommunicationDetails.system_type_id = pSystemTypeID

            ' Only the fields set above are assigned before the update is issued.
            lnContactCommunicationDetails.UpdateCommunicationDetails()

            Return iSort

        Catch ex As Exception
            ' Failures are logged under "ff_UpdateCommunication". The function then returns 0, not
            ' the iSort it was given.
            fp_LogSyncError(ex, "ff_UpdateCommunication", "", "", "")
        End Try
    End Function

    ''' <summary>
    ''' Takes one comma-separated record whose first field is the ContactID. It writes the fields by
    ''' position into every column of the matching dsSync Contact row, then saves through
    ''' fAdap_Contact.
    ''' </summary>
    Private Function fp_UpdateContactTable(ByRef pData As String)
        Try

            ' Split has no quoting, so a value that contains a comma shifts all later fields one
            ' column to the right.
            Dim lsfieldValue() As String = pData.Split(",")

            ' The DataTable filter matches on the first field as a quoted string. Only the first
            ' matching row is written.
            Dim ldRows() As DataRow = dsSync.Tables("Contact").Select("ContactID='" & lsfieldValue(0) & "'")
            If ldRows.Length > 0 Then
                ' Column i receives field i. A record with fewer fields than the table has columns
                ' throws IndexOutOfRange part way through, and the Catch logs it.
                For iLoop As Integer = 0 To dsSync.Tables("Contact").Columns.Count - 1
                    ldRows(0)(iLoop) = lsfieldValue(iLoop)
                Next
            End If

            ' The adapter saves only the selected rows. When no row matched, an empty array is
            ' passed.
            fAdap_Contact.Update(ldRows)


        Catch ex As Exception
            fp_LogSyncError(ex, "fp_UpdateContactTable", "", "", "")
        End Try
    End Function

#End Region

#Region "Mac"

    ''' <summary>
    ''' Returns the text of a sync control file; nothing is written to disk here. pType turns on
    ''' exactly one command flag, and any other value leaves all of them OFF. Because pLastSyncDate
    ''' is ByRef, the caller also sees it cleared or shifted below.
    ''' </summary>
    Private Function PrepAppleScriptControlFile(ByRef pType As String, ByRef pLastSyncDate As String, ByRef pExportFolder As String, ByRef pEmailAttachmentFolder As String, ByRef pContactApp As String, ByRef pEventApp As String, ByRef pEmailApp As String, Optional ByRef pTimeDiffInSeconds As Double = 0) As String
        Try

            Dim lsFileName As String
            Dim lsDateFormat As String
            Dim lsCreateContacts As String
            Dim lsCreateEmails As String
            Dim lsCreateEvents As String
            Dim lsDisplayContacts As String
            Dim lsDisplayEmails As String
            Dim lsDisplayEvents As String
            Dim lsSyncContacts As String
            Dim lsSyncEmails As String
            Dim lsSyncEvents As String

            lsFileName = ""
            lsCreateContacts = "OFF"
            lsCreateEmails = "OFF"
            lsCreateEvents = "OFF"
            lsDisplayContacts = "OFF"
            lsDisplayEmails = "OFF"
            lsDisplayEvents = "OFF"
            lsSyncContacts = "OFF"
            lsSyncEmails = "OFF"
            lsSyncEvents = "OFF"
            ' The DATEFORMAT line always says "US", matching the en-US parsing and formatting of
            ' the last sync date below.
            lsDateFormat = "US"

            Select Case pType
                Case "SYNC_CONTACTS"
                    lsSyncContacts = "ON"
                Case "SYNC_EMAILS"
                    lsSyncEmails = "ON"
                    ' For an email sync with AppleMail the last sync date is blanked.
                    ' LAST_SYNC_DATE is then written empty, and the time shift below is skipped.
                    If pEmailApp = "AppleMail" Then
                        pLastSyncDate = ""
                    End If
                Case "SYNC_EVENTS"
                    lsSyncEvents = "ON"
                Case "DISPLAY_CONTACTS"
                    lsDisplayContacts = "ON"
                Case "DISPLAY_EMAILS"
                    lsDisplayEmails = "ON"
                Case "DISPLAY_EVENTS"
                    lsDisplayEvents = "ON"
                Case "CREATE_CONTACTS"
                    lsCreateContacts = "ON"
                Case "CREATE_EMAILS"
                    lsCreateEmails = "ON"
                Case "CREATE_EVENTS"
                    lsCreateEvents = "ON"

            End Select

            ' The shift happens only when there is a nonzero difference and a date string that
            ' reads as a date once converted to US format.
            If pTimeDiffInSeconds <> 0 AndAlso pLastSyncDate <> "" AndAlso IsDate(ConvertToUSDateFormat(pLastSyncDate)) Then
                Dim ldOffsetscDt As New Date
                ' Parses the string with the pattern GetDateFormatter picks for it, in en-US
                ' culture, then adds the difference in seconds. For example, 10:00:00 AM with a
                ' difference of 3600 becomes 11:00:00 AM, and -3600 gives 9:00:00 AM.
                ldOffsetscDt = Microsoft.VisualBasic.DateAdd(Microsoft.VisualBasic.DateInterval.Second, pTimeDiffInSeconds, Date.ParseExact(pLastSyncDate, GetDateFormatter(pLastSyncDate), New CultureInfo("en-US")))
                ' Writes the shifted value back into the ByRef argument using
                ' formatterWithTimeMeridian, so the file and the caller get the same string.
                pLastSyncDate = ldOffsetscDt.ToString(formatterWithTimeMeridian, New CultureInfo("en-US", True))
            End If

            Dim lsText As String
            lsText = ""
            ' Header and section lines are written as apostrophe-prefixed remarks. The same prefix
            ' marks the disabled field mappings further down.
            lsText = lsText & "' SynManager INI File" & vbCrLf
            lsText = lsText & "' Updated June 6, 2011" & vbCrLf
            lsText = lsText & "' Copyright 2011, BRINOMEX Software" & vbCrLf
            lsText = lsText & vbCrLf
            lsText = lsText & "'MISC" & vbCrLf
            lsText = lsText & "'--------------------------------------------------------------" & vbCrLf
            ' The product name comes from gs_ProductMode. The log purge period is fixed at 30
            ' days.
            lsText = lsText & "PARENT_PRODUCT_NAME=" & gs_ProductMode & vbCrLf
            lsText = lsText & "PURGE_LOG_DAYS=30" & vbCrLf
            lsText = lsText & "DATEFORMAT=" & lsDateFormat & vbCrLf
            lsText = lsText & vbCrLf
            lsText = lsText & vbCrLf
            lsText = lsText & "'COMMANDS - One ore more of these commands may be toggled On or Off" & vbCrLf
            lsText = lsText & "'--------------------------------------------------------------" & vbCrLf
            ' Exactly one of these nine flags can be ON, the one chosen by pType above.
            lsText = lsText & "CREATE_CONTACTS=" & lsCreateContacts & vbCrLf
            lsText = lsText & "CREATE_EMAILS=" & lsCreateEmails & vbCrLf
            lsText = lsText & "CREATE_EVENTS=" & lsCreateEvents & vbCrLf
            lsText = lsText & "DISPLAY_CONTACTS=" & lsDisplayContacts & vbCrLf
            lsText = lsText & "DISPLAY_EMAILS=" & lsDisplayEmails & vbCrLf
            lsText = lsText & "DISPLAY_EVENTS=" & lsDisplayEvents & vbCrLf
            lsText = lsText & "SYNC_CONTACTS=" & lsSyncContacts & vbCrLf
            lsText = lsText & "SYNC_EMAILS=" & lsSyncEmails & vbCrLf
            lsText = lsText & "SYNC_EVENTS=" & lsSyncEvents & vbCrLf
            lsText = lsText & vbCrLf
            lsText = lsText & vbCrLf
            lsText = lsText & "' TARGET APPLICATIONS" & vbCrLf
            lsText = lsText & "'--------------------------------------------------------------" & vbCrLf
            ' The application names are copied into the file exactly as the caller passed them.
            lsText = lsText & "APP_CONTACT=" & pContactApp & vbCrLf
            lsText = lsText & "APP_EMAIL=" & pEmailApp & vbCrLf
            lsText = lsText & "APP_EVENT=" & pEventApp & vbCrLf
            lsText = lsText & vbCrLf
            lsText = lsText & vbCrLf
            lsText = lsText & "' LAST SYNC DATE - The date of the last sync" & vbCrLf
            lsText = lsText & "'--------------------------------------------------------------" & vbCrLf
            lsText = lsText & "LAST_SYNC_DATE=" & pLastSyncDate & vbCrLf
            lsText = lsText & vbCrLf
            lsText = lsText & vbCrLf

            lsText = lsText & "'PATHS" & vbCrLf
            lsText = lsText & "'--------------------------------------------------------------" & vbCrLf
            ' Slashes become colons, the separator in classic Mac paths used by AppleScript. For
            ' example, "Users/ann/Export" becomes "Users:ann:Export".
            lsText = lsText & "MER_PATH=" & pExportFolder.Replace("/", ":") & vbCrLf
            lsText = lsText & "DEFAULT_STORE_ATTACHMENTS_PATH_MAIL=" & pEmailAttachmentFolder.Replace("/", ":") & vbCrLf
            ' The AppleScript log path reuses the export folder, not a folder of its own.
            lsText = lsText & "DEFAULT_STORE_APPLESCRIPT_LOG_PATH=" & pExportFolder.Replace("/", ":") & vbCrLf

            lsText = lsText & vbCrLf
            lsText = lsText & vbCrLf

            lsText = lsText & "'MER FILES" & vbCrLf
            lsText = lsText & "'--------------------------------------------------------------" & vbCrLf
            ' The exchange file names are fixed, so both sides of the sync must use these exact
            ' names inside MER_PATH.
            lsText = lsText & "EVENT_MER_FILE=AO_Event.mer" & vbCrLf
            lsText = lsText & "CONTACT_MER_FILE=AO_Contact.mer" & vbCrLf
            lsText = lsText & "EMAIL_MER_FILE=AO_EMail.mer" & vbCrLf
            lsText = lsText & "DELETED_MER_FILE=AO_Deleted_Items.mer" & vbCrLf
            lsText = lsText & vbCrLf
            lsText = lsText & "'CONTACT DEFAULT LABELS" & vbCrLf
            lsText = lsText & "'--------------------------------------------------------------" & vbCrLf
            ' The default labels are constant text and do not depend on any argument.
            lsText = lsText & "CONTACT_PHONE1_LABEL=AO Phone 1" & vbCrLf
            lsText = lsText & "CONTACT_PHONE2_LABEL=AO Phone 2" & vbCrLf
            lsText = lsText & "CONTACT_PHONE3_LABEL=AO Phone 3" & vbCrLf
            lsText = lsText & "CONTACT_EMAIL1_LABEL=AO Email 1" & vbCrLf
            lsText = lsText & "CONTACT_EMAIL2_LABEL=AO Email 2" & vbCrLf
            lsText = lsText & "CONTACT_EMAIL3_LABEL=AO Email 3" & vbCrLf
            lsText = lsText & "CONTACT_FAX_LABEL=AO Fax" & vbCrLf
            lsText = lsText & "CONTACT_URL_LABEL=AO URL" & vbCrLf
            lsText = lsText & "CONTACT_MOBILE_LABEL=AO Mobile" & vbCrLf
            lsText = lsText & "CONTACT_ADDRESS_LABEL=AO Address" & vbCrLf
            lsText = lsText & vbCrLf
            lsText = lsText & "'CONTACT FIELD MAPPING - AppleScript_Field=Mer Field" & vbCrLf
            lsText = lsText & "'--------------------------------------------------------------" & vbCrLf
            ' Each mapping line pairs an AppleScript field key with a column name in the .mer
            ' files, as its section header shows.
            lsText = lsText & "FIELD_CONTACT_ID=ID" & vbCrLf
            lsText = lsText & "FIELD_CONTACT_SYNCID=SyncID" & vbCrLf
            lsText = lsText & "FIELD_CONTACT_MODIFY_DATE=Modify_Date" & vbCrLf
            lsText = lsText & "FIELD_CONTACT_MODIFY_TIME=Modify_Time" & vbCrLf
            lsText = lsText & "FIELD_CONTACT_COMPANY=Company" & vbCrLf
            lsText = lsText & "FIELD_CONTACT_FILE_AS=File_As" & vbCrLf
            lsText = lsText & "FIELD_CONTACT_FILE_SAL=Sal" & vbCrLf
            lsText = lsText & "FIELD_CONTACT_FIRST_NAME=First_Name" & vbCrLf
            lsText = lsText & "FIELD_CONTACT_LAST_NAME=Last_Name" & vbCrLf
            lsText = lsText & "FIELD_CONTACT_MIDDLE_NAME=Middle_Name" & vbCrLf
            lsText = lsText & "FIELD_CONTACT_JOB_TITLE=Job_Title" & vbCrLf
            lsText = lsText & "FIELD_CONTACT_BUSINESS_ADDRESS=Business_Address" & vbCrLf
            lsText = lsText & "FIELD_CONTACT_BUSINESS_CITY=Business_City" & vbCrLf
            lsText = lsText & "FIELD_CONTACT_BUSINESS_STATE=Business_State" & vbCrLf
            lsText = lsText & "FIELD_CONTACT_BUSINESS_ZIP=Business_Zip" & vbCrLf
            lsText = lsText & "FIELD_CONTACT_BUSINESS_COUNTRY=Business_Country" & vbCrLf
            lsText = lsText & "FIELD_CONTACT_NOTES=Notes" & vbCrLf
            lsText = lsText & "FIELD_CONTACT_CATEGORIES=Categories" & vbCrLf
            lsText = lsText & "FIELD_CONTACT_BUSINESS_FAX=Business_Fax" & vbCrLf
            lsText = lsText & "FIELD_CONTACT_BUSINESS_URL=BusinessHomePage" & vbCrLf
            lsText = lsText & "FIELD_CONTACT_BUSINESS_PHONE1=Business_Phone1" & vbCrLf
            lsText = lsText & "FIELD_CONTACT_BUSINESS_PHONE2=Business_Phone2" & vbCrLf
            lsText = lsText & "FIELD_CONTACT_BUSINESS_PHONE3=Business_Phone3" & vbCrLf
            lsText = lsText & "FIELD_CONTACT_EMAIL1=Email1" & vbCrLf
            lsText = lsText & "FIELD_CONTACT_EMAIL2=Email2" & vbCrLf
            lsText = lsText & "FIELD_CONTACT_EMAIL3=Email3" & vbCrLf
            lsText = lsText & "FIELD_CONTACT_MOBILE_PHONE=Mobile_Phone" & vbCrLf
            lsText = lsText & "FIELD_CONTACT_PATH=PATH" & vbCrLf
            lsText = lsText & "FIELD_CONTACT_PHONE1_LABEL=Phone1_Label" & vbCrLf
            lsText = lsText & "FIELD_CONTACT_PHONE2_LABEL=Phone2_Label" & vbCrLf
            lsText = lsText & "FIELD_CONTACT_PHONE3_LABEL=Phone3_Label" & vbCrLf
            lsText = lsText & "FIELD_CONTACT_EMAIL1_LABEL=Email1_Label" & vbCrLf
            lsText = lsText & "FIELD_CONTACT_EMAIL2_LABEL=Email2_Label" & vbCrLf
            lsText = lsText & "FIELD_CONTACT_EMAIL3_LABEL=Email3_Label" & vbCrLf
            lsText = lsText & "FIELD_CONTACT_FAX_LABEL=Fax_Label" & vbCrLf
            lsText = lsText & "FIELD_CONTACT_URL_LABEL=URL_Label" & vbCrLf
            lsText = lsText & "FIELD_CONTACT_MOBILE_LABEL=Mobile_Label" & vbCrLf
            lsText = lsText & "FIELD_CONTACT_ADDRESS_LABEL=Address_Label" & vbCrLf
            ' Entries that are not used are still written, but with the apostrophe prefix.
            lsText = lsText & "' FIELD_CONTACT_ATTACHMENTS_PATH=Attachments_Path" & vbCrLf
            lsText = lsText & "' FIELD_CONTACT_ATTACHMENTS_ORIGINAL=Attachments_Original" & vbCrLf
            lsText = lsText & "' FIELD_CONTACT_ATTACHMENTS_ENCODED=Attachments_Encoded" & vbCrLf
            lsText = lsText & "' FIELD_CONTACT_MESSAGE_CLASS=Message_Class" & vbCrLf
            lsText = lsText & vbCrLf
            lsText = lsText & vbCrLf
            lsText = lsText & "'EMAIL FIELD MAPPING - AppleScript_Field=Mer Field" & vbCrLf
            lsText = lsText & "'--------------------------------------------------------------" & vbCrLf
            lsText = lsText & "FIELD_EMAIL_ID=ID" & vbCrLf
            lsText = lsText & "FIELD_EMAIL_SYNCID=SyncID" & vbCrLf
            lsText = lsText & "FIELD_EMAIL_MODIFY_DATE=Modify_Date" & vbCrLf
            lsText = lsText & "FIELD_EMAIL_MODIFY_TIME=Modify_Time" & vbCrLf
            lsText = lsText & "FIELD_EMAIL_ATTACHMENTS_ORIGINAL=Attachments_Original" & vbCrLf
            lsText = lsText & "FIELD_EMAIL_ATTACHMENTS_ENCODED=Attachments_Encoded" & vbCrLf
            lsText = lsText & "FIELD_EMAIL_EMAIL_TO=Email_To" & vbCrLf
            lsText = lsText & "FIELD_EMAIL_EMAIL_CC=Email_CC" & vbCrLf
            lsText = lsText & "FIELD_EMAIL_EMAIL_BCC=Email_BCC" & vbCrLf
            lsText = lsText & "FIELD_EMAIL_EMAIL_BODY=Email_TextBody" & vbCrLf
            lsText = lsText & "FIELD_EMAIL_EMAIL_FROM=Email_From" & vbCrLf
            lsText = lsText & "FIELD_EMAIL_EMAIL_SENT_ON=SentOn" & vbCrLf
            lsText = lsText & "FIELD_EMAIL_EMAIL_SUBJECT=Email_Subject" & vbCrLf
            lsText = lsText & "FIELD_EMAIL_PATH=PATH" & vbCrLf
            lsText = lsText & "FIELD_EMAIL_CATEGORY=Category" & vbCrLf
            lsText = lsText & "' FIELD_EMAIL_EMAIL_TYPE=Email_Type" & vbCrLf
            lsText = lsText & "' FIELD_EMAIL_MESSAGE_CLASS=Message_Class" & vbCrLf
            lsText = lsText & "' FIELD_EMAIL_EMAIL_HTMLBODY=Email_HTMLBody" & vbCrLf
            lsText = lsText & "' FIELD_EMAIL_ATTACHMENTS=Attachments" & vbCrLf
            lsText = lsText & "' FIELD_EMAIL_ATTACHMENTS_PATH=Attachments_Path" & vbCrLf
            lsText = lsText & vbCrLf
            lsText = lsText & vbCrLf

            lsText = lsText & "'EVENT FIELD MAPPING - AppleScript_Field=Mer Field" & vbCrLf
            lsText = lsText & "'--------------------------------------------------------------" & vbCrLf
            lsText = lsText & "FIELD_EVENT_ID=ID" & vbCrLf
            lsText = lsText & "FIELD_EVENT_SYNCID=SyncID" & vbCrLf
            lsText = lsText & "FIELD_EVENT_MODIFY_DATE=Modify_Date" & vbCrLf
            lsText = lsText & "FIELD_EVENT_MODIFY_TIME=Modify_Time" & vbCrLf
            lsText = lsText & "FIELD_EVENT_SUBJECT=Subject" & vbCrLf
            lsText = lsText & "FIELD_EVENT_STARTDATE=StartDate" & vbCrLf
            lsText = lsText & "FIELD_EVENT_ENDDATE=EndDate" & vbCrLf
            lsText = lsText & "FIELD_EVENT_DURATION=Duration" & vbCrLf
            lsText = lsText & "FIELD_EVENT_BODY=Body" & vbCrLf
            lsText = lsText & "FIELD_EVENT_FULLDAY=FullDay" & vbCrLf
            lsText = lsText & "FIELD_EVENT_ATTENDEES=Attendees" & vbCrLf
            lsText = lsText & "FIELD_EVENT_PATH=PATH" & vbCrLf
            lsText = lsText & "' FIELD_EVENT_ATTACHMENTS_PATH=Attachments_Path" & vbCrLf
            lsText = lsText & "' FIELD_EVENT_ATTACHMENTS_ORIGINAL=Attachments_Original" & vbCrLf
            lsText = lsText & "' FIELD_EVENT_ATTACHMENTS_ENCODED=Attachments_Encoded" & vbCrLf
            lsText = lsText & "' FIELD_EVENT_MESSAGE_CLASS=Message_Class" & vbCrLf
            lsText = lsText & vbCrLf
            lsText = lsText & vbCrLf
            lsText = lsText & "'DELETED ITEMS FIELD MAPPING - AppleScript_Field=Mer Field" & vbCrLf
            lsText = lsText & "'--------------------------------------------------------------" & vbCrLf
            ' Deleted items map only a sync id, item type, delete date and time, and path. There
            ' are no modify stamps as in the other sections.
            lsText = lsText & "FIELD_DELETEDITEMS_SYNCID=SyncID" & vbCrLf
            lsText = lsText & "FIELD_DELETEDITEMS_ITEMTYPE=ItemType" & vbCrLf
            lsText = lsText & "FIELD_DELETEDITEMS_DELETEDATE=DeleteDate" & vbCrLf
            lsText = lsText & "FIELD_DELETEDITEMS_DELETETIME=DeleteTime" & vbCrLf
            lsText = lsText & "FIELD_DELETEDITEMS_ITEMPATH=ItemPath" & vbCrLf

            ' The difference is written with its sign flipped, so 3600 appears as -3600. This is
            ' the final line of the text and has no trailing line break.
            lsText = lsText & "SERVER_CLIENT_TIME_DIFF_SECONDS=" & pTimeDiffInSeconds * -1


            Return lsText

        Catch ex As Exception
            ' On any exception the error is logged and the function returns Nothing, not a partial
            ' file.
            fp_LogSyncError(ex, "PrepAppleScriptControlFile", "", "", "")
        End Try
    End Function

#End Region

End Class
