Option Strict Off
Imports System.Web.UI.DataVisualization.Charting
Imports System.Web.UI.WebControls
Imports System.Web.Caching
Imports System.IO


''' <summary>
''' Holds one file path, fixed at construction, for a cache removal callback. Use one instance per
''' image file.
''' </summary>
Public Class ChartImageDestructor

    Private chartFileName As String

    Public Sub New(ByVal filename As String)
        chartFileName = filename
    End Sub

    ''' <summary>
    ''' Callback method to delete a chart image from directory
    ''' </summary>
    ''' <param name="k">System.String</param>
    ''' <param name="v">System.Object</param>
    ''' <param name="r">CacheItemRemovedReason</param>
    Sub RemovedCallback(ByVal k As String, ByVal v As Object, ByVal r As CacheItemRemovedReason)

        ' Runs for every removal reason. Any failure, such as a locked file, is swallowed, so the
        ' file can remain on disk.
        Try
            System.IO.File.Delete(chartFileName)
        Catch e As Exception
        End Try

    End Sub

End Class
