Imports System.Text
Imports System.Net
Imports System.Management
Imports System.IO

Public Module mdlPatchUpdate
    Function fp_IsInternetConnectionAvailable() As Boolean
        Dim response As HttpWebResponse
        Try
            ' Connectivity is probed with a synchronous GET to a fixed public site; this call
            ' blocks the caller until a response arrives or the default request timeout expires.
            Dim request As HttpWebRequest = CType(System.Net.WebRequest.Create("http://www.google.com"), HttpWebRequest)
            response = CType(request.GetResponse(), HttpWebResponse)
            ' Only the status code is needed, so the request is aborted once the response headers
            ' are in hand and the body is never read.
            request.Abort()
            ' GetResponse throws a WebException for error statuses, so those reach the Catch
            ' blocks; a non-exception status other than 200 falls out of the If and the function
            ' returns its default value, False.
            If response.StatusCode = HttpStatusCode.OK Then
                Return True
            End If
        Catch ex As WebException
            Return False
        Catch ex1 As Exception
            Return False
        Finally
            ' Runs on every exit path, including the Return statements inside the Try and the
            ' Catch blocks.
            response = Nothing
        End Try
    End Function

    Function gp_GetUpdates(Optional MessageOnly As Boolean = False) As String
        Try
            ' Every early exit returns an empty string, so a caller cannot tell "offline" from
            ' "fetch failed" or from "a newer patch exists but MessageOnly is False".
            If fp_IsInternetConnectionAvailable() = False Then
                Return String.Empty
            End If
            Dim ls_WebText As String = ""
            Dim ls_Message As String = ""
            Dim lb_Processed As Boolean = False
            'Fetch the text from the URL
            ls_WebText = gf_GetWebDoc(gs_PatchUpdateURL)
            ' gf_GetWebDoc signals any failure with Nothing; an empty body continues, yields a
            ' single element below, leaves the version fields empty, and CInt("") then throws into
            ' the outer Catch.
            If ls_WebText Is Nothing Then
                Return String.Empty
            End If
            ' lb_Processed starts False and nothing in the loop sets it True, so the Exit Do at
            ' the bottom leaves after the first pass.
            Do
                ' Removing LF leaves CR as the only line break, so whether the split below uses
                ' the whole vbCrLf or just its first character, CR, each line of the file becomes
                ' one element.
                ls_WebText = ls_WebText.Replace(vbLf, "")
                '
                ' Split it into an array based on a string contained in vbcrlf
                '
                ' Palce holders
                Dim PUMajorVersion As String = String.Empty
                Dim PUMinorVersion As String = String.Empty
                Dim PUBuildNumber As String = String.Empty
                Dim UpdateFile As String = String.Empty
                Dim UpdateDisabled As String = String.Empty
                Dim IncreaseGridMaxScan As String = String.Empty
                Dim IncreaseChartMaxScan As String = String.Empty
                Dim RenameCharts As String = String.Empty
                Dim UpdateLog As String = String.Empty
                Dim CorrectChartNames As String = String.Empty
                Dim FixChartCaption As String = String.Empty
                Dim FixCRLFAlignment As String = String.Empty
                Dim UpdateMajorVersion As String = String.Empty
                Dim UpdateMinorVersion As String = String.Empty
                Dim UpdateBuildVersion As String = String.Empty
                ' The update file alternates label lines and value lines; only odd indexes 1
                ' through 23 are read, so the file needs at least 24 lines or the indexing throws
                ' and the outer Catch returns an empty string.
                Dim sVer() As String = ls_WebText.Split(vbCrLf)
                If UBound(sVer) > 0 Then
                    PUMajorVersion = sVer(1)
                    PUMinorVersion = sVer(3)
                    PUBuildNumber = sVer(5)
                    'Download location of the patch
                    UpdateFile = sVer(7)
                    UpdateDisabled = sVer(9)
                    IncreaseGridMaxScan = sVer(11)
                    IncreaseChartMaxScan = sVer(13)
                    RenameCharts = sVer(15)
                    'Location of the update log
                    UpdateLog = sVer(17)
                    CorrectChartNames = sVer(19)
                    FixChartCaption = sVer(21)
                    FixCRLFAlignment = sVer(23)
                End If

                Try
                    ' The running version comes from the executing assembly's file version; a
                    ' missing or all-zero version falls back to the AppVer setting.
                    Dim UpdateCurrentVersion As String = FileVersionInfo.GetVersionInfo(Reflection.Assembly.GetExecutingAssembly().Location).FileVersion

                    If (UpdateCurrentVersion Is Nothing) Or (UpdateCurrentVersion = "") Or (UpdateCurrentVersion = "0.0.0.0") Then
                        ' This reads the settings path from the current web session, so a call
                        ' made outside an HTTP request throws here and returns an empty string.
                        UpdateCurrentVersion = ff_GetSettings("APPSETTINGS", "AppVer", Web.HttpContext.Current.Session("gs_SettingPath"))
                        ' For a setting such as "16.1.5" this gives major 16, minor 1 and build 5;
                        ' a value with fewer than three parts throws at sArr(1) or sArr(2) and is
                        ' caught below.
                        Dim sArr As String() = UpdateCurrentVersion.Split(".")
                        If sArr.Length > 0 Then
                            UpdateMajorVersion = sArr(0)
                            UpdateMinorVersion = sArr(1)
                            UpdateBuildVersion = sArr(2)
                        Else
                            Return ("")
                        End If

                    Else

                        UpdateMajorVersion = FileVersionInfo.GetVersionInfo(Reflection.Assembly.GetExecutingAssembly().Location).FileMajorPart
                        UpdateMinorVersion = FileVersionInfo.GetVersionInfo(Reflection.Assembly.GetExecutingAssembly().Location).FileMinorPart
                        UpdateBuildVersion = FileVersionInfo.GetVersionInfo(Reflection.Assembly.GetExecutingAssembly().Location).FileBuildPart

                    End If

                Catch ex As Exception
                    Return String.Empty
                End Try

                ' Only display the message if the patch version is newer than the running version
                If CInt(PUMajorVersion) > CInt(UpdateMajorVersion) Or (CInt(PUMajorVersion) = CInt(UpdateMajorVersion) And (CInt(PUMinorVersion) > CInt(UpdateMinorVersion) Or (CInt(PUMinorVersion) = CInt(UpdateMinorVersion) And CInt(PUBuildNumber) > CInt(UpdateBuildVersion)))) Then

                    ' Only the exact value "1" suppresses the notice; an empty or any other value
                    ' lets it through.
                    If UpdateDisabled <> "1" Then
                        ls_WebText = ""
                        ' Only callers passing MessageOnly get the HTML notice; other callers get
                        ' an empty string when a newer patch exists.
                        If Not MessageOnly Then
                            Return String.Empty
                        End If
                        Dim PatchVersion As String = PUMajorVersion & "." & PUMinorVersion & "." & PUBuildNumber
                        Dim CurrentVersion As String = UpdateMajorVersion & "." & UpdateMinorVersion & "." & UpdateBuildVersion
                        ' The download and log links are taken verbatim from the fetched file and
                        ' open in a window targeted "new".
                        ls_Message = "Free update is available for ArchiOffice 2016. You can <b>"
                        ls_Message = ls_Message & "<a href=""" & UpdateFile & """ target=""new"">click here to download</a> </b>this update"
                        ls_Message = ls_Message & "<b>(<a href=""" & UpdateLog & """  target=""new"">View log file</a>)</b>.<BR>"
                        ls_Message &= "<b>Important:</b> Downloaded patch must only be installed on the <b>web server</b>.<BR>"
                        ' Every occurrence of the hard-coded product name is swapped for the
                        ' current product mode, so the same text serves each edition.
                        ls_Message = ls_Message.Replace("ArchiOffice", gs_ProductMode)
                        Return ls_Message
                    Else
                        Return ""
                    End If
                End If

                If Not lb_Processed Then
                    Exit Do
                End If
                ls_WebText = gf_GetWebDoc(gs_PatchUpdateURL)
                lb_Processed = False
            Loop
            ' Reached only when the patch is not newer; with MessageOnly the still-empty
            ' ls_Message is returned.
            If Not MessageOnly Then
                ls_Message = "You are using the latest version of ArchiOffice 2016."
                ls_Message = ls_Message.Replace("ArchiOffice", gs_ProductMode)
            End If
            Return ls_Message
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function
    Function gf_GetWebDoc(ByVal URL As String, _
                     Optional ByVal UseProxy As Boolean = False, _
                     Optional ByVal ProxyAddress As String = "", _
                     Optional ByVal ProxyPort As Integer = 0, _
                     Optional ByVal UserName As String = "", _
                     Optional ByVal PassWord As String = "", _
                     Optional ByVal Domain As String = "", _
                     Optional ByVal ShowProgress As Boolean = False) As String
        'Gets the specified web document by wrting to a stream reader
        Try
            Dim sWebData As String = String.Empty
            Dim bWebData As Byte() = New Byte(999) {}
            Dim objWebRequest As System.Net.WebRequest
            Dim objWebResponse As System.Net.WebResponse
            Dim objStreamReader As System.IO.StreamReader
            Dim objWebProxy As System.Net.WebProxy

            ' WebRequest.Create picks the request type from the URL scheme, so non-HTTP URLs are
            ' accepted here as well.
            objWebRequest = WebRequest.Create(URL)

            If UseProxy Then
                objWebProxy = New System.Net.WebProxy(ProxyAddress, ProxyPort)
                ' The domain-qualified credential is used only when a domain is given; otherwise
                ' just the user name and password go to the proxy.
                If Domain <> "" Then
                    objWebProxy.Credentials = New System.Net.NetworkCredential(UserName, PassWord, Domain)
                Else
                    objWebProxy.Credentials = New System.Net.NetworkCredential(UserName, PassWord)
                End If
                objWebRequest.Proxy = objWebProxy
            End If
            objWebRequest.Method = "GET"
            ' The timeout is in milliseconds, so a server that takes longer than 5 seconds makes
            ' GetResponse throw, and the function returns Nothing.
            objWebRequest.Timeout = 5000
            objWebResponse = objWebRequest.GetResponse()

            ' With ShowProgress set, the body is not read and an empty string is returned, which
            ' callers cannot tell apart from an empty document.
            If ShowProgress = False Then
                objStreamReader = New StreamReader(objWebResponse.GetResponseStream, System.Text.Encoding.UTF8)
                sWebData = objStreamReader.ReadToEnd
                objStreamReader.Close()
            End If
            Return sWebData
        Catch ex As Exception
            Return Nothing
        End Try

    End Function
    'A common function to be used as reusable and generate a request object to be sent over for DAT or DW3
    'July 23, 2012 Bring in the proxy credentials domain and the request time out so we dont have the framework level timeout coming into play
    'The reason for timeout specified as a differenr field is that requests with proxy authentication take much longer than authentication 
    ' free proxy based requests
    Friend Function gf_GenerateWebRequest(ByVal URL As String, _
                                      ByVal pDataIn As String, _
                                      Optional ByVal pContentType As String = "application/text;charset=utf-8", _
                                      Optional ByVal pMethod As String = "GET", _
                                      Optional ByVal UseProxy As Boolean = False, _
                                      Optional ByVal ProxyAddress As String = "", _
                                      Optional ByVal ProxyPort As Integer = 0, _
                                      Optional ByVal Domain As String = "", _
                                      Optional ByVal UserName As String = "", _
                                      Optional ByVal PassWord As String = "", _
                                      Optional ByVal pTimeOut As Int16 = 2000) As String
        ' ------------------------------------------
        ' DATE    : June30, 2011
        ' NAME    : gf_GenerateWebRequest
        ' PURPOSE : To perform a Web Request launching with the desired parameters
        ' ------------------------------------------
        ' MODIFICATION HISTORY
        ' ------------------------------------------

        Dim objWebReponse As System.Net.HttpWebResponse = Nothing
        Dim lo_WebRequest As System.Net.HttpWebRequest = Nothing
        Dim lo_RequestWriter As System.IO.StreamWriter = Nothing
        Dim ls_WebResult As String = Nothing

        ' The request is built by gf_CreateRequestObject and sent, with one retry without a proxy
        ' for proxy or authentication failures. Errors come back as text starting "Error : "
        ' instead of as exceptions, so callers must test that prefix. A Nothing from
        ' gf_CreateRequestObject surfaces as a NullReferenceException message in that text.
        Try
            lo_WebRequest = gf_CreateRequestObject(URL, pDataIn, pContentType, pMethod, UseProxy, ProxyAddress, ProxyPort, Domain, UserName, PassWord, pTimeOut)

            ' The comparison is case-sensitive, so a lowercase "post" gets no body written. For a
            ' POST, the request stream must be written and closed before GetResponse is called.
            If pMethod = "POST" Then
                lo_RequestWriter = New System.IO.StreamWriter(lo_WebRequest.GetRequestStream())
                lo_RequestWriter.Write(pDataIn)
                lo_RequestWriter.Flush()
                lo_RequestWriter.Close()
            End If

            Try
                objWebReponse = lo_WebRequest.GetResponse
            Catch ex As Exception
                'Proxy based request which is expecting atuhenrtication fails probably in the getresponse because the proxy server is expecting another credentais field besides the one we 
                'use to authenticate on the DW3 behalf. Ie. we providesuch field to authneicate against AO2016 shall, the proxy is expecting principal, domain etc before lettng me request goto the DW3 side on AO2016 behalf
                If ex.Message.Contains("Proxy") Or ex.Message.Contains("proxy") Or ex.Message.Contains("Authentication") Then
                    'So we need to drop the proxy and regenerate a web request without proxy since the DW3 is probably on the LAN (on the same subnet)
                    lo_WebRequest = Nothing
                    ' A fresh request object is needed because an HttpWebRequest cannot be sent a
                    ' second time after GetResponse has been called on it.
                    lo_WebRequest = gf_CreateRequestObject(URL, pDataIn, pContentType, pMethod, UseProxy, ProxyAddress, ProxyPort, Domain, UserName, PassWord, pTimeOut)
                    ' Clearing Proxy bypasses both the supplied proxy and any default proxy, so
                    ' the retry goes straight to the host. A failure here is not retried and lands
                    ' in the outer Catch.
                    lo_WebRequest.Proxy = Nothing
                    If pMethod = "POST" Then
                        lo_RequestWriter = New System.IO.StreamWriter(lo_WebRequest.GetRequestStream())
                        lo_RequestWriter.Write(pDataIn)
                        lo_RequestWriter.Flush()
                        lo_RequestWriter.Close()
                    End If
                    objWebReponse = lo_WebRequest.GetResponse
                Else
                    Throw
                End If
            End Try

            If objWebReponse IsNot Nothing Then
                Dim objStreamReader As System.IO.StreamReader = New StreamReader(objWebReponse.GetResponseStream, System.Text.Encoding.UTF8)
                ls_WebResult = objStreamReader.ReadToEnd
                objStreamReader.Close()
                objWebReponse.Close()
                objWebReponse = Nothing
            End If

        Catch ex As Exception
            ' A timeout becomes the fixed text "Error : Timed Out" so callers can test for it;
            ' other failures carry the exception message.
            If ex.Message.Contains("timed out") Then
                ls_WebResult = "Error : Timed Out"
            Else
                ls_WebResult = "Error : " & ex.Message
            End If
        Finally
            ' Closing a StreamWriter that is already closed has no effect, so this is harmless
            ' after the normal Close above and covers a write that threw midway.
            If lo_RequestWriter IsNot Nothing Then
                lo_RequestWriter.Close()
                lo_RequestWriter = Nothing
            End If

            If lo_WebRequest IsNot Nothing Then
                lo_WebRequest = Nothing
            End If

            ' This closes the response when reading its stream failed before the normal Close
            ' above ran.
            If objWebReponse IsNot Nothing Then
                objWebReponse.Close()
                objWebReponse = Nothing
            End If
        End Try

        Return ls_WebResult
    End Function

    ''' <summary>
    ''' Builds an HTTP/1.1 keep-alive request with a fixed user agent and the given method, timeout
    ''' and content type. It returns Nothing on any exception, such as a malformed URL, a non-HTTP
    ''' scheme whose request cannot be cast to HttpWebRequest, or a Nothing pDataIn.
    ''' </summary>
    Private Function gf_CreateRequestObject(ByVal URL As String, _
                                     ByVal pDataIn As String, _
                                     Optional ByVal pContentType As String = "application/text;charset=utf-8", _
                                     Optional ByVal pMethod As String = "GET", _
                                     Optional ByVal UseProxy As Boolean = False, _
                                     Optional ByVal ProxyAddress As String = "", _
                                     Optional ByVal ProxyPort As Integer = 0, _
                                     Optional ByVal Domain As String = "", _
                                     Optional ByVal UserName As String = "", _
                                     Optional ByVal PassWord As String = "", _
                                     Optional ByVal pTimeOut As Int16 = 2000) As System.Net.HttpWebRequest

        ' ------------------------------------------
        ' DATE    : June30, 2011
        ' NAME    : gf_CreateRequestObject
        ' PURPOSE : To perform a Web Request launching with the desired parameters
        '           this funciton is further used by an export specialied fucntion or import specialized function.
        '           the loadexternalfile function with the print only mode uses the export function to generate its 
        '           request object for DAT/DW3
        '           Please look into the ImportFile and ExportFile withSKEY function to see its usage there 
        '           this is to make the request genreation function somewhat easily pluggable so thta any such functionality if expanded in the future
        '           could reuse this fuction
        ' ------------------------------------------
        ' MODIFICATION HISTORY
        ' ------------------------------------------
        Dim lo_WebRequest As System.Net.HttpWebRequest = Nothing

        Try
            lo_WebRequest = System.Net.WebRequest.Create(URL)
            lo_WebRequest.ProtocolVersion = System.Net.HttpVersion.Version11
            lo_WebRequest.KeepAlive = True
            lo_WebRequest.UserAgent = "ArchiOffice/14.0"


            If UseProxy Then
                Dim objWebProxy As System.Net.WebProxy = New System.Net.WebProxy(ProxyAddress, ProxyPort)
                If Domain <> "" Then
                    objWebProxy.Credentials = New System.Net.NetworkCredential(UserName, PassWord, Domain)
                Else
                    objWebProxy.Credentials = New System.Net.NetworkCredential(UserName, PassWord)
                End If

                lo_WebRequest.Proxy = objWebProxy
            End If

            ' The same user name and password serve both as proxy credentials and as a preemptive
            ' Basic header to the target, sent even without a proxy when both are non-empty; for
            ' example, "user" and "pw" give "Basic dXNlcjpwdw==".
            If UserName <> "" And PassWord <> "" Then
                Dim authByteArray As Byte() = System.Text.Encoding.UTF8.GetBytes(UserName + ":" + PassWord)
                lo_WebRequest.Headers("Authorization") = "Basic " + Convert.ToBase64String(authByteArray)
            End If


            lo_WebRequest.Method = pMethod
            ' The timeout is in milliseconds; the Int16 parameter caps it at 32767, and the
            ' default 2000 means 2 seconds.
            lo_WebRequest.Timeout = pTimeOut

            lo_WebRequest.ContentType = pContentType
            ' The length is the UTF-8 byte count, not the character count ("é" counts as 2), which
            ' matches what the default UTF-8 StreamWriter writes for a POST.
            lo_WebRequest.ContentLength = System.Text.Encoding.UTF8.GetByteCount(pDataIn)

            Return lo_WebRequest
        Catch ex As Exception
            Return Nothing
        End Try

    End Function
    ''' <summary>
    ''' Reading NewsList.GetNews fills an empty list through FillNews, so the loop here adds lines
    ''' only when that fill produced nothing. The function has no Return on its normal path, so it
    ''' yields Nothing, and every exception is swallowed.
    ''' </summary>
    Function gp_GetNewsAndUpdates() As String
        Try
            If fp_IsInternetConnectionAvailable() = False Then
                Return String.Empty
            End If
            ' The news file is downloaded before the list is checked, so it is fetched even when
            ' the list is already filled; a failed fetch returns Nothing, and .Replace then throws
            ' into the empty Catch.
            Dim ls_news() As String = gf_GetWebDoc(gc_NewsURL).Replace(vbLf, "").Split(vbCrLf)
            If NewsList.GetNews.Count > 0 Then Return ""
            With ls_news
                If UBound(ls_news) > 0 Then
                    ' The loop stops one short of the last element, which is the text after the
                    ' final line break; "a", CR LF, "b", CR LF gives ["a","b",""], so items a and
                    ' b are added. A file with no line break adds nothing.
                    For i = 0 To .Count - 2
                        NewsList.Add_News(ls_news(i).ToString, "")
                    Next
                End If
            End With
        Catch ex As Exception

        End Try
    End Function
End Module

''' <summary>
''' A process-wide shared cache of News items, guarded by one lock. The constructor is private, so
''' only the Shared members are used. SyncLock is reentrant, which lets GetNews call FillNews and
''' Add_News while already holding m_lock.
''' </summary>
Public Class NewsList
    Private Shared m_newslst As List(Of News)
    Private Shared ReadOnly m_lock As New Object()
    ''' <summary>
    ''' Holds the raw downloaded news text; once it is non-empty, FillNews reuses it instead of
    ''' downloading again.
    ''' </summary>
    Public Shared gs_News As String = String.Empty

    Private Sub New()
    End Sub
    Public Shared Sub Add_News(ByVal pNews As String, ByVal pURL As String)
        SyncLock m_lock
            GetNewsList.Add(New News() With {.pw = pNews, .NewsUrl = pURL})
        End SyncLock
    End Sub
    ''' <summary>
    ''' Creates the list lazily on first use. It declares no return type, so it returns Object, and
    ''' Add_News calls Add on it through late binding.
    ''' </summary>
    Public Shared Function GetNewsList()
        SyncLock m_lock
            If m_newslst Is Nothing Then
                m_newslst = New List(Of News)()
            End If
            Return m_newslst
        End SyncLock
    End Function
    ''' <summary>
    ''' The getter returns the shared list itself, so callers iterate it outside the lock. Setting
    ''' it to Nothing makes the next read create an empty list and refill it from the cached gs_News
    ''' text, without a new download.
    ''' </summary>
    Public Shared Property GetNews As List(Of News)
        Get
            SyncLock m_lock
                If GetNewsList.Count() = 0 Then
                    FillNews()
                End If
                Return m_newslst
            End SyncLock
        End Get
        Set(ByVal value As List(Of News))
            m_newslst = value
        End Set
    End Property

    ''' <summary>
    ''' Each call appends entries with empty URLs and removes nothing, so a second call on a filled
    ''' list duplicates every item; GetNews calls it only when the list is empty. A failed download
    ''' leaves gs_News empty, so a later call tries the download again.
    ''' </summary>
    Public Shared Sub FillNews()
        Try
            If String.IsNullOrEmpty(gs_News) AndAlso fp_IsInternetConnectionAvailable() Then
                gs_News = gf_GetWebDoc(gc_NewsURL)
            End If
            If String.IsNullOrEmpty(gs_News) Then Exit Sub
            Dim ls_news() As String = gs_News.Replace(vbLf, "").Split(vbCrLf)
            If UBound(ls_news) > 0 Then
                For i As Integer = 0 To ls_news.Count() - 2
                    Add_News(ls_news(i).ToString, "")
                Next
            End If
        Catch ex As Exception

        End Try
    End Sub
End Class
''' <summary>
''' A plain holder for one news line and its link; both values are Nothing until set, and NewsList
''' always sets the link to an empty string.
''' </summary>
Public Class News
    Private m_News As String
    Private m_NewsUrl As String
    Public Sub New()
    End Sub
    Public Property pw() As String
        Get
            Return m_News
        End Get
        Set(ByVal value As String)
            m_News = value
        End Set
    End Property
    Public Property NewsUrl() As String
        Get
            Return m_NewsUrl
        End Get
        Set(ByVal value As String)
            m_NewsUrl = value
        End Set
    End Property
End Class
