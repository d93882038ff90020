Imports System
Imports System.IO
Imports System.Management


''' <summary>
''' Turns local or mapped-drive paths into UNC paths, creating a disk share when a local folder has
''' none.
''' </summary>
Public Module mdlUncPath


#Region "DECLARATIONS"
#End Region


#Region "FUNCTION: GetUNCPath"
    ''' <summary>
    ''' Paths that already start with "\\" come back unchanged, with no trailing backslash added.
    ''' Otherwise a mapped drive is tried first and sharing the local folder second. For example,
    ''' "Z:\Reports" with Z: mapped to "\\srv\data" gives "\\srv\data\Reports\".
    ''' </summary>
    Public Function GetUNCPath(ByVal pPathString As String) As String

        'convert a local path to UNC path
        If Not (pPathString.StartsWith("\\")) Then

            pPathString = GetRemoteName(pPathString)

            ' Reached only when GetRemoteName found no mapping. The share created or found here
            ' points at this exact folder, not at a drive root.
            If Not (pPathString.StartsWith("\\")) Then
                pPathString = ConvertLocalPathToUNCPath(pPathString)
            End If

            ' An empty result stays empty so callers can detect failure rather than receive a lone
            ' "\".
            If Not (pPathString = "" OrElse pPathString.EndsWith("\")) Then
                pPathString = pPathString & "\"
            End If
        End If

        Return pPathString

    End Function
#End Region


#Region "FUNCTION: GetRemoteName"
    ''' <summary>
    ''' The input is returned unchanged when it is empty, when its first colon sits beyond index 1,
    ''' when no connection matches, or on any exception. A path with no colon at all passes the
    ''' check below.
    ''' </summary>
    Public Function GetRemoteName(ByVal sFilePath As String) As String

        Try
            'given a file path on a mapped drive, will return the UNC to that folder.
            '_FilePath should be the local path to the file or directory, not a UNC path.
            '_FilePath is not checked for validity, nor is it encoded for use in a CSS or SQL query string
            If Not (sFilePath <> String.Empty AndAlso _
               sFilePath.IndexOf(":") <= 1) Then
                Return sFilePath
            End If

            'if the file is not on a mapped drive, just return the file path
            If sFilePath.StartsWith("\") Then
                Return sFilePath
            End If

            'Pass in the path to the file as a query, looking for the remote name.
            'Each machine a network drive is mapped to may have a different UNC to that drive,
            'but since each machine a file may be accessed from may have a different drive mapping,
            'there is a mapping of drive to UNC in the Win32_NetworkConnection table for every 
            'machine the drive is mapped on.
            'RemoteName is the UNC path to the share, but root folder of the local drive (such as C:\ if mapped to C) would not be returned.
            Dim sMappedFileTable As New ManagementObjectSearcher("SELECT RemoteName FROM win32_NetworkConnection WHERE LocalName = '" & sFilePath.Substring(0, 2) & "'")
            ' LocalName holds the drive letter with its colon, so only the first two characters
            ' are used, e.g. "Z:". Only the first matching row is used.
            For Each oReg As ManagementObject In sMappedFileTable.Get
                Dim sRemoteName As String = TryCast(oReg("RemoteName"), String)
                ' For example, RemoteName "\\srv\data" plus "\Reports" from "Z:\Reports" gives
                ' "\\srv\data\Reports".
                sRemoteName &= sFilePath.Substring(2)
                Return sRemoteName
            Next
            ' A local fixed drive has no network connection, so it lands here unchanged and
            ' GetUNCPath then shares it.
            Return sFilePath
        Catch ex As Exception
            Return sFilePath
        End Try

    End Function
#End Region


#Region "FUNCTION: ConvertLocalPathToUNCPath"
    Public Function ConvertLocalPathToUNCPath(ByVal sharedFolderpath As String) As String

        Try

            ' The share is created with, and later looked up by, the same unslashed string,
            ' because the Win32_Share lookup compares Path by equality.
            If sharedFolderpath.EndsWith("\") = True Then
                sharedFolderpath = sharedFolderpath.Substring(0, sharedFolderpath.Length - 1)
            End If

            ' One fixed share name is used per product mode. If a share of that name already
            ' exists, none is made, and the path lookup below only succeeds when some share
            ' already points at this folder.
            If gs_ProductMode.ToUpper = "ENGINEEROFFICE" Then
                Call MakeSharedFolder(sharedFolderpath, "EO2015_Docs", "")
            Else
                Call MakeSharedFolder(sharedFolderpath, "AO2015_Docs", "")
            End If


            Return mdlUncPath.ConvertLocalFolderPathToIPBasedUNCPath(sharedFolderpath)
        Catch ex As Exception
            ' Any failure yields "", which GetUNCPath leaves without a trailing backslash.
            Return ""
        End Try

    End Function

#End Region

#Region "FUNCTION TO GET COMPLETE UNC FOR GIVEN FOLDER NAME"
    ''' <summary>
    ''' THIS FUNCTION WILL GIVE COMPLETE UNC PATH FOR A LOCAL FOLDER 
    ''' IF THE GIVEN LOCAL FOLDER IS NOT SHARED THEN IT WILL RETURN AN EMPTY STRING 
    ''' </summary>
    ''' <param name="localFolderName">Give the complete path of the local folder</param>
    ''' <returns>Return Empty String if the given folder name not found then Returns UNC </returns>
    ''' <remarks></remarks>
    Public Function ConvertLocalFolderPathToIPBasedUNCPath(ByVal localFolderName As String) As String
        Dim unc As String = String.Empty
        Try
            ' Backslashes are doubled and quotes escaped for the WQL string literal, e.g.
            ' C:\Reports becomes 'C:\\Reports'.
            Dim ManagementObjects As ManagementObjectSearcher = New ManagementObjectSearcher("SELECT Name FROM Win32_share WHERE path ='" & localFolderName.Replace("\", "\\").Replace("'", "\'") & "'")
            Dim MObjectColl As ManagementObjectCollection = ManagementObjects.Get()

            If Not (MObjectColl.Count = 0) Then
                For Each oManagementObject As ManagementObject In MObjectColl
                    Dim machineIPAddress As String = mdlUncPath.ReturnMachineIP.ToString
                    unc = TryCast(oManagementObject("Name"), String)
                    unc = "\\" & machineIPAddress & "\" & unc
                    Return unc
                Next
            End If

            Return unc

        Catch ex As Exception
            Return ""
        End Try
    End Function
#End Region


#Region "FUNCTION: GetMappedDriveList"
    ''' <summary>
    ''' Returns Nothing, not an empty list, on any failure, and an empty list when no drives are
    ''' mapped. Names are drive letters such as "Z:".
    ''' </summary>
    Public Function GetMappedDriveList() As List(Of String)

        Try
            Dim oLst As New List(Of String)
            Dim options As New ConnectionOptions()
            ' Impersonate makes WMI run the query under the caller's identity.
            options.Impersonation = ImpersonationLevel.Impersonate
            Dim scope As New ManagementScope(New ManagementPath("\\" & Environment.MachineName & "\root\cimv2"), options)
            Dim query As New ObjectQuery("select * from Win32_MappedLogicalDisk")
            Dim searcher As New ManagementObjectSearcher(scope, query)
            For Each oManagementObject As ManagementObject In searcher.Get()
                oLst.Add(oManagementObject.Properties("Name").Value.ToString)
            Next
            Return oLst
        Catch ex As Exception
            Return Nothing
        End Try

    End Function
#End Region


#Region "FUNCTION: ConvertMappedDriveLetterToSharedUNCPath"
    ''' <summary>
    ''' Follows the same rules as GetRemoteName. A bare "Z:" gets the RemoteName with nothing
    ''' appended.
    ''' </summary>
    Public Function ConvertMappedDriveLetterToSharedUNCPath(ByVal pMappedDriveLetter As String) As String

        'Each machine a network drive is mapped to may have a different UNC to that drive,
        'but since each machine a file may be accessed from may have a different drive mapping,
        'there is a mapping of drive to UNC in the Win32_NetworkConnection table for every 
        'machine the drive is mapped on.
        'RemoteName is the UNC path to the share, but root folder of the local drive (such as C:\ if mapped to C) would not be returned.
        Return GetRemoteName(pMappedDriveLetter)

    End Function
#End Region


#Region "FUNCTION: MakeSharedFolder"
    ''' <summary>
    ''' This function creates a shared folder if it doesn't exist 
    ''' </summary>
    ''' <param name="FolderPath">Give the complete path of the folder which need to be shared</param>
    ''' <param name="ShareName">Give the share Name for the shared Folder</param>
    ''' <param name="Description">Give Some Description of the Folder</param>
    ''' <remarks></remarks>
    Public Sub MakeSharedFolder(ByVal FolderPath As String, ByVal ShareName As String, ByVal Description As String)
        ' This sub never throws. Callers can only tell whether a share exists by looking it up
        ' afterwards.
        Try
            ' The name comparison ignores case and path, so any existing share with this name
            ' skips creation. An empty ShareName also exits here.
            If SharedFolderExists(ShareName).ToUpper = ShareName.ToUpper Then
                Exit Sub
            End If

            Dim sharedFolder As ManagementClass = New ManagementClass("Win32_Share")
            Dim inputParams As ManagementBaseObject = sharedFolder.GetMethodParameters("Create")
            inputParams("Description") = Description
            inputParams("Name") = ShareName
            inputParams("Path") = FolderPath
            ' Type 0 is a disk drive share.
            inputParams("Type") = 0
            Dim returnValue As ManagementBaseObject = sharedFolder.InvokeMethod("Create", inputParams, Nothing)

            ' A ReturnValue of 0 means success for Win32_Share.Create.
            If Not CUInt(returnValue.Properties("ReturnValue").Value) = 0 Then
                Throw New Exception("Unable to share directory.")
            End If
        Catch ex As Exception

        End Try

    End Sub
#End Region

#Region "FUNCTION: DeleteShare"
    ''' <summary>
    ''' function to delete a network share of a directory.
    ''' </summary>
    ''' <param name="shareName">Give the Share Name</param>
    ''' <returns>returns 0 if successfull 1 in case of error </returns>
    Public Function DeleteShare(ByVal shareName As String) As Integer
        ' Returns 0 on success, the WMI return code otherwise, and 1 when an exception occurs.
        Dim success As Integer = 1
        Try
            Dim share As New ManagementObject _
       ("root\cimv2", "Win32_Share.Name='" & _
       Replace(Replace(shareName, "\", "\\"), "'", "\'") & "'", Nothing)
            Dim delShare As ManagementBaseObject = _
       share.InvokeMethod("delete", Nothing, Nothing)
            success = CUInt(delShare.Properties("ReturnValue").Value)
            Return success
        Catch ex As Exception
            Return 1
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Picks the first IPv4 address in DNS host entry order and skips IPv6. Returns Nothing when
    ''' none is found or the lookup fails.
    ''' </summary>
    Public Function ReturnMachineIP() As System.Net.IPAddress
        Try
            Dim ipHostName As String = System.Net.Dns.GetHostName()
            Dim ipHostEntry As System.Net.IPHostEntry = System.Net.Dns.GetHostEntry(ipHostName)
            Dim arrayIPAddress As System.Net.IPAddress() = ipHostEntry.AddressList
            Dim ipAddress As System.Net.IPAddress = Nothing
            For Each OneAddress As System.Net.IPAddress In arrayIPAddress
                If OneAddress.AddressFamily = _
           System.Net.Sockets.AddressFamily.InterNetwork Then
                    ipAddress = OneAddress
                    Exit For
                End If
            Next
            If ipAddress Is Nothing Then Throw New _
       ApplicationException("You have no IP of Version 4.Server can not run witout it")
            Return ipAddress
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Only Type 0 shares are listed, which leaves out special shares such as IPC$. Unlike most
    ''' functions in this module, WMI errors propagate to the caller.
    ''' </summary>
    Public Function GetSharedFolders() As List(Of String)
        Dim lst As New List(Of String)

        Dim ManagementObjects As New ManagementObjectSearcher("select * from win32_share")
        Dim ManagementObjectClass As New ManagementClass("Win32_Share")
        For Each mObject As ManagementObject In ManagementObjects.Get
            Dim shareType As String = mObject("Type").ToString()
            If shareType = "0" Then
                Dim shareName As String = mObject("Name").ToString()
                Dim sharePath As String = mObject("Path").ToString()
                Dim shareCaption As String = mObject("Caption").ToString()
                lst.Add(shareName)
            End If
        Next
        Return lst
    End Function


#Region "FUNCTION: SharedFolderExists"
    ''' <summary>
    ''' Check if a share exists
    ''' </summary>
    ''' <param name="pShareFolderName">Ouput :Returns back the share name if a consistant folder is already shared other wise empty string</param>
    ''' <remarks></remarks>
    Public Function SharedFolderExists(ByVal pShareFolderName As String) As String
        ' Returns the share name as stored, with its original casing, or "" when no disk share of
        ' that name exists.
        Dim shareFolderName As String = ""
        Dim ManagementObjects As New ManagementObjectSearcher("SELECT * FROM Win32_Share WHERE name = '" & Replace(Replace(pShareFolderName, "\", "\\"), "'", "\'") & "'")
        Dim ManagementObjectClass As New ManagementClass("Win32_Share")
        For Each mObject As ManagementObject In ManagementObjects.Get
            Dim shareType As String = mObject("Type").ToString()
            If shareType = "0" Then
                Dim shareName As String = mObject("Name").ToString()
                Dim sharePath As String = mObject("Path").ToString()
                Dim shareCaption As String = mObject("Caption").ToString()
                If shareName.ToUpper = pShareFolderName.ToUpper Then
                    shareFolderName = shareName
                    Exit For
                End If
            End If
        Next
        Return shareFolderName
    End Function
#End Region

End Module
