Partial Public Class ProjectOptions
    Inherits System.Web.UI.Page

End Class
