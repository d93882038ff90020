''' <summary>The folder picker as the users' sync page opens it (a Mac's scratch folder).</summary>
<Collection("WebApp")>
Public Class FolderPickerTests
    Private ReadOnly _f As WebAppFixture

    Public Sub New(f As WebAppFixture)
        _f = f
    End Sub

    <Fact>
    Public Sub FolderList_WithAbsolutePaths_ListsTheServersFolders()
        Dim b = New Browser(_f).Login("Admin", "Admin", NameOf(FolderPickerTests))
        b.Get("FolderList/folderlist.aspx?frm=UsersSync&txtBox=txtScratchFolder&RootFolder=&FileType=*&SelMode=Folder&IsAbsolutePath=True")
        Assert.True(b.Status = 200, b.Html)
        Assert.Contains(">tmp<", b.Html)
    End Sub
End Class
