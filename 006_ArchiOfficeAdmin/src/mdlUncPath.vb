' Turns a local or mapped-drive folder path into a UNC path that other machines can reach.
' GetUNCPath first asks WMI which network connection backs the drive letter. If the path is still
' local, the folder is shared through Win32_Share and the result is built as \\<IPv4
' address>\<share name>, using the first IPv4 address of this host. The share helpers put their
' arguments into WQL strings, and share creation is skipped when a share of that name already
' exists.
Imports System.Net
Imports System.Net.Sockets
Imports System.Management
Public Module mdlUncPath

    ''' <summary>
    ''' Input that is already UNC is returned as it is, with no trailing backslash added. Otherwise
    ''' "Z:\Docs" on a drive mapped to \\srv\data becomes "\\srv\data\Docs\", and a local folder
    ''' becomes "\\&lt;IP&gt;\&lt;share&gt;\" after it is shared. An empty conversion result stays
    ''' empty.
    ''' </summary>
    Public Function GetUNCPath(pPathString As String) As String
        If pPathString.StartsWith("\\") = False Then
            pPathString = GetRemoteName(pPathString)
            If pPathString.StartsWith("\\") = False Then
                pPathString = ConvertLocalPathToUNCPath(pPathString)
            End If
            If pPathString <> "" And pPathString.EndsWith("\") = False Then
                pPathString = pPathString & "\"
            End If
        End If
        Return pPathString
    End Function

    Public Function GetRemoteName(sFilePath As String) As String
        Try
            ' Returns the input unchanged when it is empty or its first colon comes after index 1,
            ' that is, when it is not in drive form like "C:\x". Input with no colon goes on, and
            ' its first two characters are taken as the drive.
            If (sFilePath <> String.Empty AndAlso sFilePath.IndexOf(":") > 1 = False) = False Then
                Return sFilePath
            End If

            If sFilePath.StartsWith("\") Then
                ' Any exception in this method, including one from Substring on a one-character
                ' path, returns the input unchanged.
                Return sFilePath
            Else
                '''lets assume its C:\....
                Dim connectionSearcher As New ManagementObjectSearcher("SELECT RemoteName FROM win32_NetworkConnection WHERE LocalName = '" & sFilePath.Substring(0, 2) & "'")
                ' The first connection whose local name matches the two-character drive supplies
                ' the remote root, and the path after the drive is appended to it. With no
                ' matching connection, the input is returned.
                For Each share As ManagementObject In connectionSearcher.Get()
                    Dim remoteShare As String = TryCast(share("RemoteName"), String)
                    ''this is making big assumption that drive letters between machines when mapping match!
                    remoteShare = remoteShare & sFilePath.Substring(2)
                    Return remoteShare
                Next
            End If

            Return sFilePath

        Catch ex As Exception
            Return sFilePath
        End Try
    End Function

    ''' <summary>
    ''' Returns an empty string if any step throws.
    ''' </summary>
    Public Function ConvertLocalPathToUNCPath(sharedFolderpath As String) As String
        Try
            ''Remove trailing \
            If sharedFolderpath.EndsWith("\") Then
                ' The trailing backslash is removed so the same string is used both to create the
                ' share and to look it up by path.
                sharedFolderpath = sharedFolderpath.Substring(0, sharedFolderpath.Length - 1)
            End If
            '''This folder must be shared with Everyone Read/Write

            If gs_ProductMode.ToUpper = "ENGINEEROFFICE" Then
                MakeSharedFolder(sharedFolderpath, "EO2015_Docs", "")
            Else
                MakeSharedFolder(sharedFolderpath, "AO2015_Docs", "")
            End If

            Return ConvertLocalFolderPathToIPBasedUNCPath(sharedFolderpath)

        Catch ex As Exception
            Return ""
        End Try
    End Function

    Public Function ConvertLocalFolderPathToIPBasedUNCPath(localFolderName As String) As String
        Dim uncName As String = String.Empty
        Try
            ' WQL string literals use the backslash as an escape, so each backslash in the path is
            ' doubled and each single quote escaped before the path is put into the query.
            Dim shareSearcher As New System.Management.ManagementObjectSearcher("SELECT Name FROM Win32_share WHERE path ='" + Replace(localFolderName.Replace("\", "\\"), "'", "\'") + "'")
            Dim shares As ManagementObjectCollection = shareSearcher.[Get]()
            If shares.Count <> 0 Then
                ''As we are looping it's always going to be 1 but then who knows
                For Each share As ManagementObject In shares
                    ' Only the first share for the path is used. If ReturnMachineIP yields
                    ' Nothing, ToString throws and the general catch returns an empty string.
                    Dim machineIP As String = ReturnMachineIP().ToString
                    uncName = TryCast(share("Name"), String)
                    uncName = "\\" & machineIP & "\" + uncName
                    Return uncName
                Next
            End If
            ' Empty when no share points at the folder.
            Return uncName
        Catch ex As NotImplementedException
            ' Mono has no WMI and so no shares: the server reaches the folder by its own path.
            Return localFolderName
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Returns Nothing rather than an empty list when the WMI query fails, so callers must check
    ''' for Nothing.
    ''' </summary>
    Public Function GetMappedDriveList() As List(Of String)
        Try
            Dim lvi_MappedDrives As New List(Of String)
            Dim oConnOption As New ConnectionOptions()
            oConnOption.Impersonation = ImpersonationLevel.Impersonate
            Dim oNameSpace As New ManagementPath("\\" & System.Environment.MachineName & "\root\cimv2")
            Dim oQuery As New ObjectQuery("select * from Win32_MappedLogicalDisk")
            Dim oScope As New ManagementScope(oNameSpace, oConnOption)
            Dim oSearcher As New ManagementObjectSearcher(oScope, oQuery)
            For Each oDrive As ManagementObject In oSearcher.[Get]()
                'Strings are "q:"
                lvi_MappedDrives.Add(oDrive.Properties("Name").Value.ToString())
            Next
            Return lvi_MappedDrives
        Catch ex As Exception
            Dim ls_exMessage As String = ex.Message
            Return Nothing
        End Try
    End Function

    Public Function ConvertMappedDriveLetterToSharedUNCPath(pMappedDriveLetter As String) As String
        Return GetRemoteName(pMappedDriveLetter)
    End Function

    Public Sub MakeSharedFolder(FolderPath As String, ShareName As String, Description As String)
        Try
            ' SharedFolderExists returns the stored name or an empty string. Creation is therefore
            ' skipped when a disk share of this name exists, whatever folder that share points to.
            If (SharedFolderExists(ShareName).ToUpper = ShareName.ToUpper) = True Then
                Return
            End If
            Dim newShare As New ManagementClass("Win32_Share")
            Dim inParams As ManagementBaseObject = newShare.GetMethodParameters("Create")
            inParams("Description") = Description
            inParams("Name") = ShareName
            inParams("Path") = FolderPath
            '0 for file/folder share
            inParams("Type") = 0
            ' A nonzero ReturnValue from Create means the share was not made. The exception thrown
            ' for it is caught below and discarded, so callers get no signal.
            Dim outParams As ManagementBaseObject = newShare.InvokeMethod("Create", inParams, Nothing)
            If CUInt(outParams.Properties("ReturnValue").Value) <> 0 Then
                Throw New Exception("Unable to share directory.")
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Returns the ReturnValue of the WMI delete method, 0 on success, or 1 when the share cannot
    ''' be opened or the call throws.
    ''' </summary>
    Public Function DeleteShare(shareName As String) As Integer
        Dim returnCode As Integer = 1

        Try
            Dim mo As ManagementObject = New ManagementObject("root\cimv2", "Win32_Share.Name='" & shareName & "'", Nothing)
            Dim smoRet As ManagementBaseObject = mo.InvokeMethod("delete", Nothing, Nothing)
            returnCode = CInt(CUInt(smoRet.Properties("ReturnValue").Value))
            Return returnCode
        Catch ex As Exception
            Return 1
        End Try
    End Function

    ''' <summary>
    ''' Picks the first IPv4 address in the order the host's DNS entry lists them. When there is
    ''' none, the thrown exception is caught and the function returns Nothing.
    ''' </summary>
    Public Function ReturnMachineIP() As System.Net.IPAddress
        Try
            ''Get Machine Name first
            Dim hostName As String
            Dim ipEntry As IPHostEntry
            Dim IPs() As IPAddress
            hostName = System.Net.Dns.GetHostName()
            ipEntry = System.Net.Dns.GetHostEntry(hostName)
            IPs = ipEntry.AddressList
            Dim SelectedIP As IPAddress = Nothing
            For Each ip As IPAddress In IPs
                If ip.AddressFamily = AddressFamily.InterNetwork Then
                    SelectedIP = ip
                    Exit For
                End If
            Next
            If (SelectedIP Is Nothing) Then
                Throw New ApplicationException("You have no IP of Version 4.Server can not run witout it")
            End If
            Return SelectedIP
        Catch ex As Exception
        End Try
    End Function

    Function GetSharedFolders() As List(Of String)
        Dim returnList As New List(Of String)
        ''Equivalent to net share
        Dim objectSearcher As New ManagementObjectSearcher("select * from win32_share")
        Dim objectGetter As New ManagementClass("Win32_Share")

        For Each shareData As ManagementObject In objectSearcher.[Get]()
            If shareData("Type").ToString() = "0" Then
                Dim shareName As String = shareData("Name").ToString()
                Dim sharePath As String = shareData("Path").ToString()
                Dim shareCaption As String = shareData("Caption").ToString()
            End If
        Next
        Return returnList
    End Function

    ''' <summary>
    ''' Returns the matching share's name as WMI stores it, or an empty string. Only shares of Type
    ''' 0 count, names are compared without regard to case, and single quotes in the name are
    ''' escaped for the WQL literal.
    ''' </summary>
    Public Function SharedFolderExists(pShareFolderName As String) As String
        Dim returnValue As String = ""
        Dim objectSearcher As New ManagementObjectSearcher("SELECT * FROM Win32_Share WHERE name = '" + Replace(pShareFolderName, "'", "\'") + "'")
        Dim objectGetter As New ManagementClass("Win32_Share")

        For Each shareData As ManagementObject In objectSearcher.[Get]()
            If shareData("Type").ToString() = "0" Then
                Dim shareName As String = shareData("Name").ToString()
                Dim sharePath As String = shareData("Path").ToString()
                Dim shareCaption As String = shareData("Caption").ToString()
                If (shareName.ToUpper = pShareFolderName.ToUpper) Then
                    returnValue = shareName
                    Exit For
                End If
            End If
        Next

        Return returnValue

    End Function

End Module
