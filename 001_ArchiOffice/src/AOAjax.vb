Imports System.Web.Mail
Imports System.Runtime.Serialization.Formatters.Binary
imports Jayrock.Json
imports System.Web
imports System.Web.UI
imports System.Web.SessionState
imports System.Data
imports System.Data.SqlClient
imports System.Globalization

Partial Public Class AOAjax
    Implements System.Web.IHttpHandler, IRequiresSessionState

    Private m_ProjectControl As Boolean = False 'controls wap list of restricted projects
    Private m_FiltersON As Boolean = False
    Private m_ProjectStatus As Boolean = False
    Private m_MatchbyName As Boolean = False
    Private m_InputDataString As String = String.Empty
    Private m_sql As String = String.Empty
    Private m_CurrentEmployeeID As String = String.Empty
    Private m_ProjectFilterList As String = String.Empty 'used by timesheet
    Private m_currentUserLoggedIn As String = String.Empty

    Private m_cn As New SqlConnection 'active connection
    Private m_DV As DataView 'active dataview 
    Private m_DV1 As DataView
    Private m_dt As DataTable 'active datatable

    Private SnName As String = String.Empty
    Private m_MaxRecords As Int32


    Private formatterWithTimeMeridian As String = "MM/dd/yyyy h:mm:ss tt"
    Private formatterWithDateOnly As String = "MM/dd/yyyy"

    'Generates date formatter
    Private Function GetDateFormatter(ByVal pDateString As String) As String
        ' Contains is case-sensitive, so lowercase "am" or "pm" is missed and the date-only
        ' pattern is used.
        If pDateString.Contains("AM") Or pDateString.Contains("PM") Then Return formatterWithTimeMeridian
        If (Not pDateString.Contains(":")) Then Return formatterWithDateOnly
        ' Strings without AM or PM get the date-only pattern, colon or not, so a 24-hour time
        ' makes ParseExact throw FormatException.
        Return formatterWithDateOnly
    End Function

    'Converts Date to US Format
    Private Function ConvertToUSDateFormat(ByVal pDateString As String) As Date
        ' Fixed en-US keeps month before day whatever the server culture; input must match the
        ' pattern exactly.
        Return Date.ParseExact(pDateString, GetDateFormatter(pDateString), New Globalization.CultureInfo("en-US"))
    End Function

    Dim fAdap_Contact As SqlDataAdapter
    Dim dsSync As New DataSet
End Class
