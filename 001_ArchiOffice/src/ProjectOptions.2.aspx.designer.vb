Option Strict On
Option Explicit On


Partial Public Class ProjectOptions
    Inherits Global.System.Web.UI.Page

End Class
