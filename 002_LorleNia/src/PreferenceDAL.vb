' Declares PreferenceDAL, a class with no members.
Imports Microsoft.VisualBasic
Imports System.Web
Public Class PreferenceDAL

End Class
