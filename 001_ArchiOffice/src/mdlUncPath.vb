' Turns local or mapped-drive folder paths into UNC paths by querying WMI classes for network
' connections, shares and mapped disks. GetUNCPath is the entry point. A path that already starts
' with two backslashes passes through. Otherwise GetRemoteName resolves a mapped drive, and if the
' result is still not UNC, the folder is shared and addressed as the machine's first IPv4 address
' plus the share name. Other helpers list mapped drives and disk shares, test for a share name or
' delete a share, and most of them return the input, an empty string, Nothing or 1 instead of
' throwing.
Imports System
Imports System.Management
Imports System.IO
Imports System.Reflection
Imports System.Security
Imports Microsoft.Win32
Public Module mdlUncPath

    Public Function GetUNCPath(ByVal pPathString As String) As String
        ' pPathString must not be Nothing, because StartsWith is called on it outside any Try.
        If Not pPathString.StartsWith("\\") Then
            pPathString = GetRemoteName(pPathString)
            If Not pPathString.StartsWith("\\") Then
                pPathString = ConvertLocalPathToUNCPath(pPathString)
            End If
            If pPathString <> "" AndAlso Not pPathString.EndsWith("\") Then
                pPathString = pPathString & "\"
            End If
        End If
        Return pPathString
    End Function

    Public Function GetRemoteName(ByVal sFilePath As String) As String
        Try
            ' A colon after index 1 means the text is not a drive path, so it is returned
            ' unchanged; C:\x has its colon at index 1 and goes on.
            If sFilePath = String.Empty OrElse sFilePath.IndexOf(":") > 1 Then
                Return sFilePath
            ElseIf sFilePath.StartsWith("\") Then
                ' Text starting with a single backslash is parsed by System.Uri; if Uri rejects
                ' it, the catch returns the input unchanged.
                Return New System.Uri(sFilePath).ToString
            Else
                Dim mo As ManagementObject
                ' The first two characters, such as Z:, are looked up as a mapped connection, with
                ' backslashes and quotes escaped for the WQL literal. If Z: maps to \\srv\share,
                ' then Z:\Docs becomes \\srv\share\Docs.
                Dim query As New ManagementObjectSearcher(("SELECT RemoteName FROM win32_NetworkConnection WHERE LocalName = '" & sFilePath.Substring(0, 2).Replace("\", "\\").Replace("'", "\'") & "'"))
                Dim moc As ManagementObjectCollection = query.Get
                For Each mo In moc
                    Return TryCast(mo.Item("RemoteName"), String) & sFilePath.Substring(2)
                Next
                ' An unmapped drive, or input shorter than two characters (its Substring throws
                ' into the catch), comes back unchanged.
                Return sFilePath
            End If
        Catch ex As Exception
            Return sFilePath
        End Try
    End Function

    Public Function ConvertLocalPathToUNCPath(ByVal sharedFolderpath As String) As String
        Try
            ' One trailing backslash is removed, so the same path string is used both to create
            ' the share and to look it up by path.
            If sharedFolderpath.EndsWith("\") Then
                sharedFolderpath = sharedFolderpath.Substring(0, sharedFolderpath.Length - 1)
            End If
            ' gs_ProductMode picks which of two share names the folder gets.
            If gs_ProductMode.ToUpper = "ENGINEEROFFICE" Then
                MakeSharedFolder(sharedFolderpath, "EO2016_Docs", "")
            Else
                MakeSharedFolder(sharedFolderpath, "AO2016_Docs", "")
            End If
            ' When MakeSharedFolder could not create a share, no share matches this path and the
            ' result is an empty string.
            Return ConvertLocalFolderPathToIPBasedUNCPath(sharedFolderpath)
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Public Function ConvertLocalFolderPathToIPBasedUNCPath(ByVal localFolderName As String) As String
        Dim mo As ManagementObject
        Dim outcomev4 As String = String.Empty

        Try
            Dim query As New ManagementObjectSearcher("SELECT Name FROM Win32_share WHERE path ='" & localFolderName.Replace("\", "\\").Replace("'", "\'") & "'")
            Dim queryCollection As ManagementObjectCollection = query.Get
            ' The first share whose Path equals the folder is used. If ReturnMachineIP yields
            ' Nothing, ToString throws and the catch returns an empty string.
            If 0 <> queryCollection.Count Then
                For Each mo In queryCollection

                    Dim compIpAddressVersionV4 As String = ReturnMachineIP().ToString
                    outcomev4 = TryCast(mo.Item("Name"), String)
                    outcomev4 = "\\" & compIpAddressVersionV4 & "\" & outcomev4
                    Return outcomev4
                Next
            End If
            Return outcomev4
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Public Function GetMappedDriveList() As List(Of String)
        Dim oReturn As List(Of String)
        Dim driveList As List(Of String)
        Dim connection As ConnectionOptions
        Dim scope As ManagementScope
        Dim path As ManagementPath
        Dim query As ObjectQuery
        Dim search As ManagementObjectSearcher
        Dim port As ManagementObject


        Try
            ' Nothing signals a failure, which callers can tell apart from an empty list when no
            ' drives are mapped.
            oReturn = Nothing
            driveList = New List(Of String)

            '*  Connection settings to management scope.
            connection = New ConnectionOptions
            ' Connects to root\cimv2 on the local machine name with impersonation and collects
            ' each mapped disk's Name, such as Z:.
            connection.Impersonation = ImpersonationLevel.Impersonate
            path = New ManagementPath(("\\" _
                            + (System.Environment.MachineName + "\root\cimv2")))
            query = New ObjectQuery("select * from Win32_MappedLogicalDisk")
            scope = New ManagementScope(path, connection)

            '*  Create the search.
            search = New ManagementObjectSearcher(scope, query)

            '*  Get Info on mapped logical drives.
            For Each port In search.Get
                driveList.Add(port.Properties("Name").Value.ToString)
            Next

            oReturn = driveList

        Catch ex As Exception
            oReturn = Nothing


        End Try

        Return oReturn

    End Function

    Public Function ConvertMappedDriveLetterToSharedUNCPath(ByVal pMappedDriveLetter As String) As String
        ' A bare drive letter such as Z: returns just the remote name, because the remainder after
        ' the first two characters is empty.
        Return GetRemoteName(pMappedDriveLetter)
    End Function

    Public Sub MakeSharedFolder(ByVal FolderPath As String, ByVal ShareName As String, ByVal Description As String)

        Try

            '* Try to create share for given folder
            '*
            Dim inParams As ManagementBaseObject
            Dim outParams As ManagementBaseObject

            ' If a share with this name already exists for this folder, nothing is created. If it
            ' points at a different folder, a numbered name is tried instead.
            Dim baseShareName As String = ShareName
            Dim shareSuffix As Integer = 1
            ' The loop runs while the current name is taken. If any share already points at this
            ' folder, under any name, nothing is created. Otherwise numbered names are tried: Docs
            ' taken gives Docs_2, then Docs_3.
            While SharedFolderExists(ShareName).ToUpper = ShareName.ToUpper
                If New ManagementObjectSearcher("SELECT Name FROM Win32_share WHERE path ='" & FolderPath.Replace("\", "\\").Replace("'", "\'") & "'").Get.Count <> 0 Then
                    Return
                End If
                shareSuffix += 1
                ShareName = baseShareName & "_" & shareSuffix.ToString
            End While
            Dim shareClass As New ManagementClass("Win32_Share")
            inParams = shareClass.GetMethodParameters("Create")

            '* Set the input parameters
            '*
            inParams("Description") = Description
            inParams("Name") = ShareName
            inParams("Path") = FolderPath
            ' Type 0 is the same value GetSharedFolders and SharedFolderExists filter on.
            inParams("Type") = 0 '* this is a disk drive
            outParams = shareClass.InvokeMethod("Create", inParams, Nothing)
            Dim errorCode As UInt32 = CType(outParams.Properties("ReturnValue").Value, UInt32)
            If errorCode <> 0 Then
                ' The exception is caught by this sub's own Try, so callers never see the failure;
                ' they only find that no share exists.
                Throw New Exception("Unable to share directory.")
            End If

        Catch ex As Exception

        End Try
    End Sub

    Public Function DeleteShare(ByVal shareName As String) As Integer
        Dim shareObj As ManagementObject
        Dim ReturnValue As UInt32

        Try

            ' Binds to the share instance by its Name key, and returns the Delete method's
            ' ReturnValue, or 1 if anything throws.
            shareObj = New ManagementObject("root\cimv2", "Win32_Share.Name='" & shareName & "'", Nothing)
            ReturnValue = CType(shareObj.InvokeMethod("delete", Nothing, Nothing).Properties("ReturnValue").Value, UInt32)
            Return CType(ReturnValue, Integer)

        Catch ex As Exception
            Return 1

        End Try

    End Function

    Public Function ReturnMachineIP() As System.Net.IPAddress
        'Reference Dotnet Framework System.Net.Dns
        'Reference Dotnet Framework System.Net.Sockets
        Dim compEntry As System.Net.IPHostEntry
        Dim compIpAddressVersionV4 As System.Net.IPAddress = Nothing

        Try

            Dim host As String = System.Net.Dns.GetHostName()
            compEntry = System.Net.Dns.GetHostEntry(host)
            ' Returns the first IPv4 address in the host's list. When there is none, the exception
            ' is caught and the function falls through to return Nothing.
            For Each anIPAddress As System.Net.IPAddress In compEntry.AddressList
                If anIPAddress.AddressFamily = Net.Sockets.AddressFamily.InterNetwork Then
                    compIpAddressVersionV4 = anIPAddress
                    'we will break, as ipaddresses are disoveredin sequence, and if machine has both types of IP on its device
                    Exit For
                End If
            Next
            If compIpAddressVersionV4 Is Nothing Then Throw New ApplicationException("You have no IP of Version 4.Server can not run witout it")
            Return compIpAddressVersionV4

        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' There is no Try here, so WMI errors propagate to the caller. Only names of Type 0 shares are
    ''' returned.
    ''' </summary>
    Public Function GetSharedFolders() As List(Of String)
        Dim objList As New List(Of String)

        ' define query  
        Dim query As New ManagementObjectSearcher("select * from win32_share")
        Dim objCIMClass As New ManagementClass("Win32_Share")
        ' execute query  
        For Each objShareInstance As ManagementObject In query.Get
            If objShareInstance("Type").ToString = "0" Then
                Dim name As String = objShareInstance("Name").ToString()
                Dim path As String = objShareInstance("Path").ToString()
                Dim caption As String = objShareInstance("Caption").ToString()
                objList.Add(name)
            End If

        Next
        Return objList

    End Function

    ''' <summary>
    ''' Returns the share's name as WMI holds it, or an empty string. The name is compared without
    ''' regard to case, which is why MakeSharedFolder compares the result with ToUpper on both
    ''' sides.
    ''' </summary>
    Public Function SharedFolderExists(ByVal pShareFolderName As String) As String
        Dim ReturnValue As String = ""
        Dim query As New ManagementObjectSearcher("SELECT * FROM Win32_Share WHERE name = '" & pShareFolderName.Replace("\", "\\").Replace("'", "\'") & "'")
        Dim objCIMClass As New ManagementClass("Win32_Share")
        ' execute query  
        For Each objShareInstance As ManagementObject In query.Get
            If objShareInstance("Type").ToString = "0" Then
                Dim name As String = objShareInstance("Name").ToString()
                Dim path As String = objShareInstance("Path").ToString()
                Dim caption As String = objShareInstance("Caption").ToString()
                If name.ToUpper = pShareFolderName.ToUpper Then
                    ReturnValue = name
                    Exit For
                End If
            End If

        Next

        Return ReturnValue

    End Function
End Module
