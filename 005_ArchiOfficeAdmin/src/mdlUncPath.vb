Imports System.Data.SqlClient
Imports System.Net
Imports System.Net.Sockets
Imports System.Management
Public Module mdlUncPath

    ''' <summary>
    ''' Paths already starting with "\\" come back unchanged, with no trailing backslash added. Any
    ''' other path goes through a mapped-drive lookup first, then through local sharing.
    ''' </summary>
    Public Function GetUNCPath(ByVal pPathString As String) As String

        If pPathString.StartsWith("\\") = False Then
            pPathString = GetRemoteName(pPathString)
            ' The mapped-drive lookup gave no UNC path, so the folder is shared and addressed by
            ' this machine's IPv4 address.
            If pPathString.StartsWith("\\") = False Then

                pPathString = ConvertLocalPathToUNCPath(pPathString)
            End If

            ' An empty result means sharing or lookup failed. It stays empty rather than becoming
            ' "\", so callers can detect the failure.
            If pPathString <> "" Then
                If pPathString.EndsWith("\") = False Then
                    pPathString = pPathString & "\"
                End If

            End If
        End If

        Return pPathString
    End Function


    'This function accepts the sFilePath and returns the UNC path for
    'all mapped drives
    Public Function GetRemoteName(ByVal sFilePath As String) As String
        Try

            ' If path indicates a URI, return the path itself.
            If (sFilePath = String.Empty) OrElse (sFilePath.IndexOf(":") > 1) Then
                Return sFilePath
            End If

            ' If path indicates an UNC path, ensure the format is consistent.
            If (sFilePath.StartsWith("\")) Then
                ' The result is the Uri string form of the path, not the backslash form.
                Return New Uri(sFilePath).ToString()

            End If

            ' The first two characters are taken as the drive spec, so "Z:\Docs" queries LocalName
            ' 'Z:'. Shorter input throws, and the catch returns the input unchanged.
            Dim wmiSearcher As New ManagementObjectSearcher("SELECT RemoteName FROM win32_NetworkConnection WHERE LocalName = '" & sFilePath.Substring(0, 2) & "'")

            ' Execute the query and gets the UNC.
            For Each share As ManagementObject In wmiSearcher.Get()
                ' Only the first matching connection is used. For example, RemoteName "\\srv\data"
                ' plus "\Docs" gives "\\srv\data\Docs".
                Return TryCast(share("RemoteName"), String) + sFilePath.Substring(2)
            Next

            ' Path is unknown or representing a local file.
            Return sFilePath
        Catch ex As Exception
            ' No need to handle exception.
            Return sFilePath
        End Try
    End Function
    Public Function ConvertLocalPathToUNCPath(ByVal sharedFolderpath As String) As String
        Dim uncPath As String
        Try


            ' The share lookup below compares the share Path exactly, so "D:\Docs\" is reduced to
            ' "D:\Docs" first.
            If sharedFolderpath.EndsWith("\") Then
                sharedFolderpath = sharedFolderpath.Substring(0, sharedFolderpath.Length - 1)
            End If

            ' The share name is fixed per product mode. If a share with that name already exists
            ' for another folder, no new share is made, and the lookup by path below can return
            ' "".
            If gs_ProductMode.ToUpper = "ENGINEEROFFICE" Then

                MakeSharedFolder(sharedFolderpath, "EO2016_Docs", "")

            Else
                MakeSharedFolder(sharedFolderpath, "AO2016_Docs", "")

            End If

            ' The result has no trailing backslash. GetUNCPath adds one.
            uncPath = ConvertLocalFolderPathToIPBasedUNCPath(sharedFolderpath)

            Return uncPath
        Catch ex As Exception
            Return ""
        End Try

    End Function
    'To Get The Physical Path Of Shared Folder
    Public Function ConvertLocalFolderPathToIPBasedUNCPath(ByVal localFolderName As String) As String
        Try


            Dim returnValue As String = String.Empty
            Dim shareName As String

            ' WQL string literals need backslashes doubled and quotes escaped, so C:\Docs is sent
            ' as 'C:\\Docs'.
            Dim searcher As New ManagementObjectSearcher("SELECT Name FROM Win32_share WHERE path ='" + localFolderName.Replace("\", "\\").Replace("'", "\'") + "'")
            Dim results As ManagementObjectCollection = searcher.Get()
            ' Only the first share found for the path is used, giving "\\<IPv4>\<share name>".
            ' When no share has this path, the result is "".
            If results.Count <> 0 Then
                For Each result As ManagementObject In results
                    ' When no IPv4 address is found, ReturnMachineIP gives Nothing, ToString
                    ' throws, and the catch returns "".
                    Dim machineIP As String = ReturnMachineIP.ToString()
                    shareName = TryCast(result("Name"), String)
                    'to solve the file problem (PDF/ images can not be read for access from IP)
                    returnValue = "\\" + machineIP + "\" + shareName
                    Return returnValue
                Next

            End If
            Return returnValue
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Returns Nothing, not an empty list, on any WMI failure, so callers must check for it.
    ''' Entries are drive names such as "Z:".
    ''' </summary>
    Public Function GetMappedDriveList() As List(Of String)
        Try


            Dim _mappedDriveList As New List(Of String)()
            Dim connectOptions As New ConnectionOptions()
            connectOptions.Impersonation = ImpersonationLevel.Impersonate
            Dim wmiPathToConnect As New ManagementPath("\\" + Environment.MachineName + "\root\cimv2")
            'Get the mapped drives
            Dim selectQueryObject As New ObjectQuery("select * from Win32_MappedLogicalDisk")
            Dim scope As New ManagementScope(wmiPathToConnect, connectOptions)
            Dim wmiSearcher As New ManagementObjectSearcher(scope, selectQueryObject)

            For Each drive As ManagementObject In wmiSearcher.Get()
                _mappedDriveList.Add(drive.Properties("Name").Value.ToString())
            Next
            Return _mappedDriveList
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    Public Function ConvertMappedDriveLetterToSharedUNCPath(ByVal pMappedDriveLetter As String) As String
        Return GetRemoteName(pMappedDriveLetter)
    End Function


    Public Sub MakeSharedFolder(FolderPath As String, ShareName As String, Description As String)

        Try


            ' If a share with this name already exists for this folder, nothing is created. If it
            ' points at a different folder, a numbered name is tried instead.
            Dim baseShareName As String = ShareName
            Dim shareSuffix As Integer = 1
            While SharedFolderExists(ShareName).ToUpper = ShareName.ToUpper
                If New ManagementObjectSearcher("SELECT Name FROM Win32_share WHERE path ='" + FolderPath.Replace("\", "\\").Replace("'", "\'") + "'").Get().Count <> 0 Then
                    Exit Sub
                End If
                shareSuffix += 1
                ShareName = baseShareName & "_" & shareSuffix.ToString
            End While

            Dim objNewShare As New ManagementClass("Win32_Share")

            Dim objNewShareParams As ManagementBaseObject = objNewShare.GetMethodParameters("Create")

            objNewShareParams("Description") = Description
            objNewShareParams("Name") = ShareName
            objNewShareParams("Path") = FolderPath
            ' Type 0 requests a regular disk share.
            objNewShareParams("Type") = 0


            Dim objReturn As ManagementBaseObject = objNewShare.InvokeMethod("Create", objNewShareParams, Nothing)

            ' A nonzero WMI return code is raised here and then swallowed below, so failures are
            ' silent. Callers learn of them only through the later lookup by path.
            If CUInt(objReturn.Properties("ReturnValue").Value) <> 0 Then
                Throw New Exception("Unable to share directory.")
            End If
        Catch ex As Exception
            'Like Folder is already share exception no action required
        End Try

    End Sub

    Public Function DeleteShare(shareName As String) As Integer
        Try
            ' The WMI object path needs the same escaping of backslashes and quotes as WQL
            ' literals.
            Dim objShareToDelete As ManagementObject = New ManagementObject("root\cimv2", "Win32_Share.Name='" + Replace(Replace(shareName, "\", "\\"), "'", "\'") + "'", Nothing)

            ' Returns the Win32_Share Delete return code, where 0 means success. Any exception,
            ' such as an unknown share, yields 1.
            Return CInt(CUInt(objShareToDelete.InvokeMethod("delete", Nothing, Nothing).Properties("ReturnValue").Value))

        Catch ex As Exception
            Return 1
        End Try
    End Function

    ''' <summary>
    ''' Returns the first IPv4 address listed for this host in DNS. When there is none, the thrown
    ''' exception is caught and Nothing is returned.
    ''' </summary>
    Public Function ReturnMachineIP() As System.Net.IPAddress
        Try


            Dim hostEntry = Dns.GetHostEntry(Dns.GetHostName)
            Dim ipAddress As System.Net.IPAddress = Nothing
            For Each strIP As System.Net.IPAddress In hostEntry.AddressList
                If strIP.AddressFamily = AddressFamily.InterNetwork Then
                    ipAddress = strIP
                    Exit For
                End If
            Next
            If ipAddress Is Nothing Then
                Throw New ApplicationException("You have no IP of Version 4.Server can not run witout it")
            End If

            Return ipAddress
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    Public Function GetSharedFolders() As List(Of String)

        Dim shareList As New List(Of String)


        Dim RmtMgmt As New ManagementObjectSearcher("select * from win32_share")
        Dim Shares As New ManagementClass("Win32_Share")

        For Each I As ManagementObject In RmtMgmt.Get()
            'A "Type" of 0 is a regular share. You may want to omit other shares:
            'I think as follows -
            '    0 = Regular share
            ' 2147483648 = _ADMIN$ IPC$ ADMIN$ shares
            ' 2147483651 = C$ D$ E$ drive shares
            ' and possibly other "weird" share types

            If I("Type").ToString = "0" Then

                'Gather the properties of interest here.
                'If properties are null, it may throw an error if not
                'explicitly checked

                Dim iName As String = I("Name").ToString
                Dim iPath As String = I("Path").ToString
                Dim iCap As String = I("Caption").ToString


            End If

        Next

        Return shareList

    End Function

    ''' <summary>
    ''' Returns the share name as WMI stores it, or "" when no regular (Type 0) share has that name.
    ''' There is no Try here, so WMI errors reach the caller.
    ''' </summary>
    Public Function SharedFolderExists(ByVal pShareFolderName As String) As String

        Dim returnValue As String = ""
        Dim RmtMgmt As New ManagementObjectSearcher("SELECT * FROM Win32_Share WHERE name = '" & Replace(Replace(pShareFolderName, "\", "\\"), "'", "\'") & "'")
        Dim Shares As New ManagementClass("Win32_Share")

        For Each I As ManagementObject In RmtMgmt.Get()
            'A "Type" of 0 is a regular share. You may want to omit other shares:
            If I("Type").ToString = "0" Then
                Dim iName As String = I("Name").ToString
                Dim iPath As String = I("Path").ToString
                Dim iCap As String = I("Caption").ToString
                If iName.ToUpper = pShareFolderName.ToUpper Then
                    returnValue = iName
                    Exit For
                End If
            End If
        Next
        Return returnValue
    End Function

End Module
