Imports System.Web.Mail
Imports System.Runtime.Serialization.Formatters.Binary
imports Jayrock.Json
imports System.Web
imports System.Web.UI
imports System.Web.SessionState
imports System.Data
imports System.Data.SqlClient
imports System.Globalization

' The handler's fields, IHttpHandler members, date helpers and ProcessRequest are in LorleNia's
' AOAjax.vb, compiled into this class (see ArchiOffice.vbproj).
Partial Public Class AOAjax

    Dim fAdap_Contact As SqlDataAdapter
    Dim dsSync As New DataSet
End Class
