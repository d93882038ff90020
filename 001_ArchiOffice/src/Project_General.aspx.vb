Imports System.Data.SqlClient
Imports System.Configuration.ConfigurationManager
Imports System.Security.Cryptography
Imports System.Web.UI.WebControls
Imports System.Web.UI.DataVisualization
Imports System.Web.UI.DataVisualization.Charting
Imports System.Drawing

Partial Public Class ProjectGeneral
    Inherits System.Web.UI.Page

End Class
