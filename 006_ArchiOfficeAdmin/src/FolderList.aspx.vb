Imports System.Web.UI.WebControls

Partial Public Class FolderList
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The query values are copied into session because the later postbacks for tree expansion
        ' and selection read them from there. Appending "" turns a missing parameter into an empty
        ' string.
        Session("srcForm") = Request("frm") & ""
        Session("srcTextBox") = Request("txtBox") & ""

        Session("pRootFolder") = Request("RootFolder") & ""
        Session("pFileType") = Request("FileType") & ""
        Session("pSelMode") = Request("SelMode") & ""
        ' pIsAbsolutePath changes only when the parameter is present, so otherwise the earlier
        ' session value stays in effect. A value that CBool cannot convert becomes False.
        If Request("IsAbsolutePath") <> "" Then
            Try
                Session("pIsAbsolutePath") = CBool(Request("IsAbsolutePath"))
            Catch ex As Exception
                Session("pIsAbsolutePath") = False
            End Try
        End If
        If Session("pIsAbsolutePath") = True Then
            ' This keeps only the drive part of the application's physical path. For example,
            ' "C:\inetpub\site" becomes "C:", so the root becomes "C:\" followed by RootFolder.
            Dim sTempPath As String = Server.MapPath(".").Replace("/", "\")
            sTempPath = sTempPath.Substring(0, sTempPath.IndexOf("\"))
            Session("pRootFolder") = sTempPath & "\" & Session("pRootFolder")
        Else
            ' In relative mode, RootFolder is resolved under the physical directory of this page.
            Session("pRootFolder") = Server.MapPath(".\" & Session("pRootFolder"))
        End If

        ' The tree is built only on the first request. Later postbacks rely on view state and on
        ' the on-demand population in tv_TreeNodePopulate.
        If Not Page.IsPostBack Then
            fp_PopulateCurrentSystemDrives()
        End If
    End Sub
    ''' <summary>
    ''' Adds one top-level node for a drive root. Its immediate subdirectories become lazily
    ''' populated children.
    ''' </summary>
    Private Sub fp_PopulateDirectories(ByVal strReportDir As String)
        Dim tn As New TreeNode
        tn.Text = strReportDir

        ' A node stays expanded only when its path equals the resolved root folder. Every other
        ' drive node is collapsed.
        If strReportDir = Session("pRootFolder") Then
        Else
            tn.Collapse()
        End If
        tv.Nodes.Add(tn)
        Try
            For Each d As String In System.IO.Directory.GetDirectories(strReportDir)
                Dim tn2 As New TreeNode
                tn2.SelectAction = Web.UI.WebControls.TreeNodeSelectAction.SelectExpand
                ' Text and Value hold only the last path segment, so "C:\Projects" gives
                ' "Projects". The tree joins node Values into ValuePath, and the selection and
                ' population handlers later rebuild the full path from it.
                tn2.Text = d.Substring(d.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1, d.Length - (d.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1))
                tn2.Value = d.Substring(d.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1, d.Length - (d.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1))
                tn2.Expanded = False
                ' PopulateOnDemand makes expanding the node raise TreeNodePopulate, which fills in
                ' its children.
                tn2.PopulateOnDemand = True
                tn.ChildNodes.Add(tn2)
            Next
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds the roots with one node per drive. Drives that are not ready, such as an empty
    ''' removable drive, get no node.
    ''' </summary>
    Private Sub fp_PopulateCurrentSystemDrives()
        If Not tv Is Nothing And tv.Nodes.Count > 0 Then
            tv.Nodes.Clear()
        End If
        Try
            For Each d As System.IO.DriveInfo In System.IO.DriveInfo.GetDrives()
                If d.IsReady Then
                    fp_PopulateDirectories(d.Name)
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Turns the selected node's ValuePath into a path string escaped for a JavaScript literal. It
    ''' then emits a script that passes the path and the target textbox id to updateWin and closes
    ''' the window.
    ''' </summary>
    Protected Sub tv_SelectedNodeChanged(sender As Object, e As EventArgs) Handles tv.SelectedNodeChanged

        Dim TreeNode1 As TreeNode = tv.SelectedNode
        Dim stemp As String

        If Session("pIsAbsolutePath") = True Then
            ' A ValuePath such as "C:\/Projects/Docs" becomes "C:\\Projects\Docs" after the slash
            ' replacement. Collapsing "\\" then gives "C:\Projects\Docs". Finally every backslash
            ' is doubled for JavaScript, so collapsing must happen first.
            stemp = TreeNode1.ValuePath
            stemp = stemp.Replace("/", "\")
            stemp = stemp.Replace("\\", "\")
            stemp = stemp.Replace("\", "\\")
            ' Quotes are escaped after the backslashes are doubled, so the backslash added here is
            ' not doubled again.
            stemp = stemp.Replace("'", "\'")
            Page.ClientScript.RegisterClientScriptBlock(GetType(FolderList), "Close Window", "<script language=Javascript> updateWin('" & stemp & "','" & System.Web.HttpUtility.JavaScriptStringEncode(CStr(Session("srcTextBox"))) & "');window.close(); </script>")
        Else
            stemp = TreeNode1.ValuePath
            ' The text after the last "\" and then after the first "/" is kept, so
            ' "C:\/Projects/Docs" gives "Projects/Docs". The result is the path below the drive
            ' root.
            stemp = stemp.Substring(stemp.LastIndexOf("\") + 1)
            stemp = stemp.Substring(stemp.IndexOf("/") + 1)
            stemp = stemp.Replace("/", "\")
            stemp = stemp.Replace("\", "\\")
            stemp = stemp.Replace("'", "\'")
            Page.ClientScript.RegisterClientScriptBlock(GetType(FolderList), "Close Window", "<script language=Javascript> updateWin('" & stemp & "','" & System.Web.HttpUtility.JavaScriptStringEncode(CStr(Session("srcTextBox"))) & "');window.close(); </script>")
        End If
    End Sub
    Protected Sub tv_TreeNodePopulate(ByVal sender As Object, ByVal e As TreeNodeEventArgs) Handles tv.TreeNodePopulate

        Dim stempFName As String

        Try
            Dim tn As New TreeNode
            tn = e.Node
            ' When pSelMode is neither "File" nor "Folder", the expanded node gets no children.
            If Session("pSelMode") = "File" Then
                Dim sTempPath As String
                Dim strDirectory() As String

                If Session("pIsAbsolutePath") = False Then
                    sTempPath = e.Node.ValuePath
                    sTempPath = sTempPath.Substring(sTempPath.LastIndexOf("\") + 1)
                    sTempPath = sTempPath.Substring(sTempPath.IndexOf("/") + 1)
                    ' In relative mode, the node path below its drive is appended to the resolved
                    ' root folder.
                    sTempPath = Session("pRootFolder") & "\" & sTempPath.Replace("/", "\")
                Else
                    sTempPath = e.Node.ValuePath
                    sTempPath = sTempPath.Replace("/", "\")
                    sTempPath = sTempPath.Replace("\\", "\")
                End If

                If IO.Directory.Exists(sTempPath) Then
                    ' The session file type becomes the extension filter, so "pdf" searches with
                    ' "*.pdf". Matching files are added as leaves before any subfolders.
                    strDirectory = IO.Directory.GetFiles(sTempPath & "\", "*." & Session("pFileType"))

                    For Each stempFName In strDirectory
                        Dim tn2 As New TreeNode
                        tn2.SelectAction = Web.UI.WebControls.TreeNodeSelectAction.Select
                        tn2.Text = IO.Path.GetFileName(stempFName)
                        tn2.Value = IO.Path.GetFileName(stempFName)
                        tn.ChildNodes.Add(tn2)
                    Next

                    strDirectory = IO.Directory.GetDirectories(sTempPath)
                    For Each stempFName In strDirectory
                        Dim tn2 As New TreeNode
                        ' In file mode, folders use Select rather than SelectExpand. Clicking a
                        ' folder therefore raises SelectedNodeChanged, while expanding it still
                        ' loads its children on demand.
                        tn2.SelectAction = Web.UI.WebControls.TreeNodeSelectAction.Select
                        tn2.Text = IO.Path.GetFileName(stempFName)
                        tn2.Value = IO.Path.GetFileName(stempFName)
                        tn2.PopulateOnDemand = True
                        tn.ChildNodes.Add(tn2)
                    Next

                End If
            ElseIf Session("pSelMode") = "Folder" Then
                Dim sTempPath As String

                ' Folder mode always rebuilds an absolute path from ValuePath, whatever the
                ' pIsAbsolutePath setting.
                sTempPath = e.Node.ValuePath
                sTempPath = sTempPath.Replace("/", "\")
                sTempPath = sTempPath.Replace("\\", "\")

                If IO.Directory.Exists(sTempPath) Then
                    Dim strDirectory() As String
                    strDirectory = IO.Directory.GetDirectories(sTempPath)
                    For Each stempFName In strDirectory
                        Dim tn2 As New TreeNode
                        tn2.SelectAction = Web.UI.WebControls.TreeNodeSelectAction.SelectExpand
                        tn2.Text = IO.Path.GetFileName(stempFName)
                        tn2.Value = IO.Path.GetFileName(stempFName)
                        tn2.PopulateOnDemand = True
                        tn.ChildNodes.Add(tn2)
                    Next
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
End Class
