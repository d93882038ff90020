Imports System.IO
Imports System.Web
Imports System.Web.UI.Page
Imports System.Web.UI
Imports System.Web.UI.WebControls
Public Class FolderList
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Controls bound from the page markup; WithEvents lets the Handles clauses below attach tv's
    ''' and btnGo's events.
    ''' </summary>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents LinkButton1 As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label2 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtDirectory As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents btnGo As Global.System.Web.UI.WebControls.ImageButton
    ''' <summary>
    ''' Each root node holds a full path in its Text, and every node below holds one folder or file
    ''' name in Value. The handlers rebuild physical paths from ValuePath, which joins those values
    ''' with the tree's "/" separator.
    ''' </summary>
    Protected WithEvents tv As Global.System.Web.UI.WebControls.TreeView

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'Put user code to initialize the page here
        Session("srcForm") = Request("frm") & ""
        Session("srcTextBox") = Request("txtBox") & ""
        Session("pRootFolder") = Request("RootFolder") & ""
        Session("pFileType") = Request("FileType") & ""
        Session("pSelMode") = Request("SelMode") & ""

        JS.RegisterHiddenField("hdnFlavor", gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        If Not Page.IsPostBack Then
            If Request.QueryString IsNot Nothing Then
                ' Project-folder mode exits before the root folder is resolved. Its tree is built
                ' from the given UNC path or from the machine's shares, never from local drives.
                If Request.QueryString("PathType") = "ProjectFolderPath" Then
                    If Not Request.QueryString("pPath") = Nothing Then
                        If Request.QueryString("pPath").StartsWith("\\") Then
                            txtDirectory.Text = Request.QueryString("pPath")
                            ' btnGo_Click reads only txtDirectory, so passing Nothing for both
                            ' arguments is enough here.
                            btnGo_Click(Nothing, Nothing)
                        Else
                            Call fp_LoadSharedFolders()
                        End If
                    Else
                        Call fp_LoadSharedFolders()
                    End If
                    Exit Sub
                Else
                    txtDirectory.Text = Document.DocumentPath("", 1)
                End If
            Else
                txtDirectory.Text = Document.DocumentPath("", 1)
            End If

        End If
        ' An unparsable value falls back to False. When the parameter is absent, the session keeps
        ' whatever an earlier request stored.
        If Not Request("IsAbsolutePath") = "" Then
            Try
                Session("pIsAbsolutePath") = CBool(Request("IsAbsolutePath"))
            Catch ex As Exception
                Session("pIsAbsolutePath") = False
            End Try
        End If
        If Session("pIsAbsolutePath") = True Then
            Dim strDrive As String

            ' Keeps only the drive part of the page's physical folder. For example,
            ' "C:\inetpub\site" cuts at the first "\" to "C:", which gives the root "C:\" &
            ' RootFolder.
            strDrive = Server.MapPath(".").Replace("/", "\")
            strDrive = strDrive.Substring(0, strDrive.IndexOf("\"))
            Session("pRootFolder") = strDrive & "\" & Session("pRootFolder")
        Else
            ' RootFolder is resolved relative to this page's own folder. tv_TreeNodePopulate
            ' prefixes it in file mode when paths are not absolute.
            Session("pRootFolder") = Server.MapPath(".\" & Session("pRootFolder"))
        End If


        If Not Page.IsPostBack Then
            ' A non-empty SpecificPath becomes the single root; otherwise every ready drive gets a
            ' root.
            If Not Request.QueryString("SpecificPath") Is Nothing Then
                If Not Request.QueryString("SpecificPath") = "" Then
                    Call fp_PopulatePointedLocation(Request.QueryString("SpecificPath"))
                Else
                    Call fp_PopulateCurrentSystemDrives()
                End If
            Else
                Call fp_PopulateCurrentSystemDrives()
            End If
        End If
    End Sub

    Private Sub fp_LoadSharedFolders()
        Try
            ' The root is the UNC form of this machine's address. Each listed share that exists
            ' under it becomes its own root node. Any failure leaves the tree as it was, with no
            ' message.
            Dim strDirectory As String = "\\" & ReturnMachineIP().ToString
            txtDirectory.Text = strDirectory
            Dim listFolders As New List(Of String)
            listFolders = GetSharedFolders()
            If listFolders.Count > 0 Then
                ' The tree is cleared only when at least one share is listed, so an empty list
                ' keeps the current nodes.
                tv.Nodes.Clear()
                For Each strFolderName As String In listFolders
                    If System.IO.Directory.Exists(strDirectory & "\" & strFolderName) Then
                        Call fp_PopulateDirectories(strDirectory & "\" & strFolderName)
                    Else : Continue For
                    End If
                Next
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub fp_PopulateDirectories(ByVal strDirectory As String)
        Dim rootnode As New TreeNode
        rootnode.Text = strDirectory
        ' Only a root equal to the resolved root folder escapes the collapse. Even so, the next
        ' line re-expands the first root node on every call.
        If strDirectory = Session("pRootFolder") Then
        Else
            rootnode.Collapse()
        End If
        tv.Nodes.Add(rootnode)
        tv.Nodes(0).Expanded = True
        Dim strName As String

        Try
            ' Child folders are added unpopulated with PopulateOnDemand, so their contents are
            ' read later by tv_TreeNodePopulate. If listing fails (for example, access denied),
            ' the root stays in the tree with no children.
            For Each strName In Directory.GetDirectories(strDirectory)
                Dim childnode As New TreeNode
                childnode.SelectAction = TreeNodeSelectAction.SelectExpand
                childnode.Text = IO.Path.GetFileName(strName)
                childnode.Value = IO.Path.GetFileName(strName)
                childnode.Expanded = False
                childnode.PopulateOnDemand = True
                rootnode.ChildNodes.Add(childnode)
            Next
        Catch ex As Exception

        End Try
    End Sub

    Private Sub fp_PopulateCurrentSystemDrives()

        Dim drvInfo As DriveInfo
        If tv IsNot Nothing And tv.Nodes.Count > 0 Then
            tv.Nodes.Clear()
        End If

        Try
            For Each drvInfo In System.IO.DriveInfo.GetDrives

                ' Drives that are not ready are skipped rather than letting DriveInfo throw.
                If drvInfo.IsReady Then
                    Call fp_PopulateDirectories(drvInfo.Name)
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub

    Private Sub fp_PopulatePointedLocation(ByVal pPath As String)
        If tv IsNot Nothing And tv.Nodes.Count > 0 Then
            tv.Nodes.Clear()
        End If
        Try
            ' The path is used exactly as given; a nonexistent path still yields a root node
            ' without children.
            Call fp_PopulateDirectories(pPath)
        Catch ex As Exception

        End Try

    End Sub

    Protected Sub tv_SelectedNodeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles tv.SelectedNodeChanged
        Dim selNode As TreeNode = tv.SelectedNode
        Dim strfileName As String
        Dim strfileNameWithoutExt As String

        strfileName = ""
        ' The file name without extension goes to the client script as its third argument.
        strfileNameWithoutExt = Path.GetFileNameWithoutExtension(tv.SelectedNode.Text)

        If Session("pIsAbsolutePath") = True Then
            ' In absolute mode the whole ValuePath is sent to the opener, with "/" turned into
            ' "\". A root "C:\" with child "Data" gives "C:\\Data", because the root text already
            ' ends in "\".
            strfileName = selNode.ValuePath
            strfileName = strfileName.Replace("/", "\")
            strfileName = HttpUtility.JavaScriptStringEncode(strfileName)
            ' The script calls updateWin with the path, the opener's text box name and the bare
            ' name, then closes this popup window. Every value is JavaScript-encoded before going
            ' inside the quotes.
            Page.ClientScript.RegisterClientScriptBlock(GetType(FolderList), "Close Window", ("<script language=Javascript> updateWin('" & strfileName & "','" & (HttpUtility.JavaScriptStringEncode(Session("srcTextBox") & "") & "','" & HttpUtility.JavaScriptStringEncode(strfileNameWithoutExt) & "');window.close(); </script>")))


        Else
            strfileName = selNode.ValuePath
            ' The path is made relative to the root: cut after the last "\", then after the first
            ' "/". "D:\Root\Docs/Sub/a.pdf" becomes "Docs/Sub/a.pdf", then "Sub/a.pdf", then
            ' "Sub\a.pdf". A root node has no "/", so IndexOf returns -1 and the string is kept
            ' whole.
            strfileName = strfileName.Substring(strfileName.LastIndexOf("\") + 1)
            strfileName = strfileName.Substring(strfileName.IndexOf("/") + 1)
            strfileName = strfileName.Replace("/", "\")
            strfileName = HttpUtility.JavaScriptStringEncode(strfileName)

            Page.ClientScript.RegisterClientScriptBlock(GetType(FolderList), "Close Window", ("<script language=Javascript> updateWin('" & strfileName & "','" & (HttpUtility.JavaScriptStringEncode(Session("srcTextBox") & "") & "','" & HttpUtility.JavaScriptStringEncode(strfileNameWithoutExt) & "');window.close(); </script>")))
        End If

    End Sub

    Protected Sub tv_TreeNodePopulate(ByVal sender As Object, ByVal e As TreeNodeEventArgs) Handles tv.TreeNodePopulate
        Try
            Dim parentNode As New TreeNode
            parentNode = e.Node
            Dim phyDirectoryToRead As String


            ' File mode lists matching files, then subfolders, under the expanded node. Folder
            ' mode lists subfolders only. Any other SelMode adds nothing.
            If Session("pSelMode") = "File" Then
                If Session("pIsAbsolutePath") = False Then
                    phyDirectoryToRead = e.Node.ValuePath
                    phyDirectoryToRead = phyDirectoryToRead.Substring(phyDirectoryToRead.LastIndexOf("\") + 1)
                    phyDirectoryToRead = phyDirectoryToRead.Substring(phyDirectoryToRead.IndexOf("/") + 1)
                    ' The same trimming as in tv_SelectedNodeChanged, but re-anchored under the
                    ' resolved root folder. This assumes the tree's root is that folder.
                    phyDirectoryToRead = Session("pRootFolder") & "\" & phyDirectoryToRead.Replace("/", "\")
                Else
                    phyDirectoryToRead = e.Node.ValuePath
                    phyDirectoryToRead = phyDirectoryToRead.Replace("/", "\")
                End If
                If System.IO.Directory.Exists(phyDirectoryToRead) Then
                    ' The filter is "*." plus the session's file type. File nodes are plain Select
                    ' leaves, while folder nodes stay expandable through PopulateOnDemand.
                    Dim aryFiles As String() = Directory.GetFiles(phyDirectoryToRead + "\", "*." & Session("pFileType"))
                    For Each fileName As String In aryFiles
                        Dim Childnode As New TreeNode
                        Childnode.SelectAction = TreeNodeSelectAction.Select
                        Childnode.Text = IO.Path.GetFileName(fileName)
                        Childnode.Value = IO.Path.GetFileName(fileName)
                        parentNode.ChildNodes.Add(Childnode)
                    Next
                    Dim arysubFolder As String() = Directory.GetDirectories(phyDirectoryToRead)
                    For Each strFolderName As String In arysubFolder
                        Dim Childnode As New TreeNode
                        Childnode.SelectAction = TreeNodeSelectAction.Select
                        Childnode.Text = System.IO.Path.GetFileName(strFolderName)
                        Childnode.Value = IO.Path.GetFileName(strFolderName)
                        Childnode.PopulateOnDemand = True
                        parentNode.ChildNodes.Add(Childnode)
                    Next
                End If
            ElseIf Session("pSelMode") = "Folder" Then
                phyDirectoryToRead = e.Node.ValuePath
                phyDirectoryToRead = phyDirectoryToRead.Replace("/", "\")
                ' "/" becomes "\", and the doubled "\" left where a root text ends in "\" is then
                ' collapsed. For example, "C:\/Data" gives "C:\\Data" and then "C:\Data".
                phyDirectoryToRead = phyDirectoryToRead.Replace("\\", "\")
                If System.IO.Directory.Exists(phyDirectoryToRead) Then
                    Dim arysubFolder As String() = Directory.GetDirectories(phyDirectoryToRead)
                    For Each strFolderName As String In arysubFolder
                        Dim Childnode As New TreeNode
                        Childnode.SelectAction = TreeNodeSelectAction.SelectExpand
                        Childnode.Text = IO.Path.GetFileName(strFolderName)
                        Childnode.Value = System.IO.Path.GetFileName(strFolderName)
                        Childnode.PopulateOnDemand = True
                        parentNode.ChildNodes.Add(Childnode)
                    Next
                End If
            End If

        Catch ex As Exception
        End Try
    End Sub

    Protected Sub btnGo_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnGo.Click
        ' Rebuilds the tree with the typed path as its single root; surrounding spaces are trimmed
        ' first.
        Call fp_PopulatePointedLocation(txtDirectory.Text.Trim())
    End Sub
End Class
