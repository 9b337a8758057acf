Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient

''' <summary>
''' Handles images, logos and report files uploaded from the preference pages, records deleted
''' calendar events so sync clients can remove them, restores the selected user row in a grid and
''' fills an invoice template list. Every database routine reads the connection from session item
''' "cnGlobal" and the client from "gs_ol_client", so they must run inside a request where those
''' items are set. A logo upload flows through fp_AddLogo: it saves the upload to the temp folder,
''' scales it with ff_ShrinkLogoImage, writes a BMP, copies it into ~/AOPhotos/Logos and stores the
''' bytes and path in the client's ol_client row. fp_RemoveLogo later sets that column back to null.
''' Several routines catch exceptions and report failure through a return value or message text
''' instead of throwing.
''' </summary>
Module mdlPreference
    ''' <summary>
    ''' Saves the upload as pID plus its own extension and returns the app-relative path. For
    ''' example, pID "42" with "me.JPG" returns "~/AOPhotos\42.JPG". A name with no dot, an unlisted
    ''' extension or any exception returns the placeholder image path instead.
    ''' </summary>
    Public Function gp_AddPicture(ByRef pPicture As FileUpload, ByVal pID As String, Optional ByVal pFolderPath As String = "~/AOPhotos\") As String
        Try
            ' The trailing backslash is needed because later paths are built by plain
            ' concatenation of folder, id and extension.
            If Not pFolderPath.EndsWith("\") Then pFolderPath = pFolderPath & "\"
            If Not System.IO.Directory.Exists(System.Web.HttpContext.Current.Server.MapPath(pFolderPath)) Then
                System.IO.Directory.CreateDirectory(System.Web.HttpContext.Current.Server.MapPath(pFolderPath))
            End If

            Dim _defLocation As String = "~/images/empty.PNG"
            If pPicture.FileName.Contains(".") = True Then
                ' Contains is case-sensitive, so both lower and upper forms are listed. A
                ' mixed-case extension such as ".Jpg" matches neither and falls through to the
                ' placeholder.
                Dim _fileTypes() As String = {".png", ".jpg", ".jpeg", ".bmp", ".gif", ".tif", ".tiff", ".psd", ".PNG", ".JPG", ".JPEG", ".BMP", ".GIF", ".TIF", ".TIFF", ".PSD"}
                Dim _pictureName As String = pPicture.FileName
                ' FileInfo is used only to parse the extension, which includes the leading dot.
                Dim _file As New IO.FileInfo(pPicture.FileName)
                Dim _fileExtension As String = _file.Extension

                If _fileTypes.Contains(_fileExtension) Then
                    Dim _deleteFilePath As String = System.Web.HttpContext.Current.Server.MapPath(pFolderPath & pID & _fileExtension)
                    ' Only a file with the same id and the same extension is replaced. Older files
                    ' for this id saved with another extension stay in the folder.
                    If IO.File.Exists(_deleteFilePath) Then IO.File.Delete(_deleteFilePath)
                    pPicture.SaveAs(System.Web.HttpContext.Current.Server.MapPath(pFolderPath & pID & _fileExtension))
                    Return pFolderPath & pID & _fileExtension
                Else
                    Return _defLocation
                End If
            End If
            Return _defLocation
        Catch ex As Exception
            Return "~/images/empty.PNG"
        End Try
    End Function
    ''' <summary>
    ''' Maps the image URL to a disk path, deletes the file if present and then clears the URL. If
    ''' anything throws, the exception is swallowed and the ImageUrl assignment is skipped, so the
    ''' control keeps its old URL.
    ''' </summary>
    Public Sub gp_DeletePicture(ByRef pPicture As Image)
        Try
            Dim _file As New IO.FileInfo(System.Web.HttpContext.Current.Server.MapPath(pPicture.ImageUrl))
            If _file.Exists Then _file.Delete()
            pPicture.ImageUrl = ""
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns Nothing on success or when nothing was posted, and otherwise returns a user-facing
    ''' message. pField chooses both the pixel box the image must fit and the ol_client column that
    ''' receives it. Any pField other than those listed leaves both limits at zero.
    ''' </summary>
    Public Function fp_AddLogo(ByVal pField As String, ByRef myFile As System.Web.UI.HtmlControls.HtmlInputFile, ByRef imgLogo As Image) As String
        Dim _height As Integer
        Dim _width As Integer
        If pField = "home_logo" Then
            _height = 280
            _width = 310

        ElseIf pField = "report_header" Or pField = "invoice_header" Then
            _height = 144
            _width = 723
        ElseIf pField = "report_footer" Or pField = "invoice_footer" Then
            _height = 80
            _width = 723

        End If
        Dim _filePath As String = ""
        Dim _myImage As System.Drawing.Image = Nothing
        Dim _resizedImage As System.Drawing.Image = Nothing
        Dim _cmd As SqlDataAdapter = Nothing
        Dim _dt As DataTable = Nothing
        Dim _cb As SqlCommandBuilder = Nothing
        Dim _duplicate As Integer
        ' Stage one copies the posted file into the server temp folder under a unique name.
        If Not myFile.PostedFile Is Nothing Then
            Dim _File1 As System.Web.HttpPostedFile = myFile.PostedFile
            If _File1.FileName <> "" Then
                ' Determine temporary location to place and uniquely name attachment...

                Dim _tempFolder As String
                _tempFolder = System.IO.Path.GetTempPath
                If Not _tempFolder.EndsWith("\") Then _tempFolder &= "\"
                ' GetFileName keeps only the name part, because some browsers send the full client
                ' path.
                Dim _fileName As String = System.IO.Path.GetFileName(_File1.FileName)
                Dim _filePath1 As String = _tempFolder & _fileName
                Dim _fileExtension As String = System.IO.Path.GetExtension(_fileName)
                If _fileExtension = "" Then
                    Return "This file does not have a program associated with it and therefore cannot be attached."
                End If

                Dim _fileNameNoExt As String = System.IO.Path.GetFileNameWithoutExtension(_fileName)
                ' Appends a counter until the name is free. If "logo.png" exists it tries
                ' "logo1.png", then "logo2.png", so another temp file is never overwritten.
                Do While System.IO.File.Exists(_filePath1)
                    _duplicate = _duplicate + 1
                    _fileName = _fileNameNoExt & _duplicate & _fileExtension
                    _filePath1 = _tempFolder & _fileName
                Loop

                Try
                    _File1.SaveAs(_filePath1)
                    _filePath = _filePath1
                Catch ex As Exception
                    Return "Selected file does not have proper permissions or file has been removed."
                End Try

            End If
        End If

        ' _filePath is only set after the temp save succeeded, so a failed or empty upload skips
        ' straight to returning Nothing.
        If _filePath <> "" Then
            Dim _tempFile As String = _filePath
            Try
                Dim _newFile1 As String = Mid(_filePath, _filePath.LastIndexOf(".") + 2)
                ' Image.FromFile keeps the file locked until the image is disposed, which is why
                ' the Finally block disposes both images before deleting the temp files.
                _myImage = System.Drawing.Image.FromFile(_filePath)

                Dim _widthColl As Int32
                Dim _heightColl As Int32
                Dim _fileWidth As Int32 = 0
                Dim _fileHeight As Int32 = 0
                _fileWidth = _myImage.Width
                _fileHeight = _myImage.Height

                ' Scales width first, then height, keeping the aspect ratio. For a 400x800 home
                ' logo, width 400 > 310 gives 310x620. Then 620 > 280 gives 280/620 of 310, which
                ' is 140, so the result is 140x280. Double-to-integer assignment rounds.
                If _fileWidth > _width Then
                    Dim l_percentage As Double
                    l_percentage = _width / _fileWidth * 100
                    _heightColl = _fileHeight * (l_percentage / 100)
                    _fileHeight = _heightColl
                    _fileWidth = _width
                End If

                If _fileHeight > _height Then
                    Dim l_percentage As Double
                    l_percentage = _height / _fileHeight * 100
                    _widthColl = _fileWidth * (l_percentage / 100)
                    _fileWidth = _widthColl
                    _fileHeight = _height
                End If

                ' Resamples only when the size changed; otherwise the original image is saved
                ' unchanged.
                If _fileWidth <> _myImage.Width OrElse _fileHeight <> _myImage.Height Then
                    _resizedImage = ff_ShrinkLogoImage(_myImage, _fileWidth, _fileHeight, CInt(_myImage.HorizontalResolution), CInt(_myImage.VerticalResolution))
                End If

                Dim stream As New System.IO.MemoryStream

                ' The URL points at a display page keyed by field, and it is set before the save
                ' below has succeeded.
                imgLogo.ImageUrl = "~/Preference/frmDisplayImage.aspx?pField=" & pField
                ' Renames the target to "<pField>.bmp" in the same temp folder, so each field
                ' always maps to one file name.
                _filePath = _filePath.Replace(System.IO.Path.GetFileName(_filePath), pField & ".bmp")

                If Not System.IO.Directory.Exists(System.Web.HttpContext.Current.Server.MapPath("~/AOPhotos\Logos\")) Then
                    System.IO.Directory.CreateDirectory(System.Web.HttpContext.Current.Server.MapPath("~/AOPhotos\Logos\"))
                End If
                Dim _Destination As String = System.Web.HttpContext.Current.Server.MapPath("~/AOPhotos\Logos\")
                Try
                    ' Output is always a bitmap, whatever the upload format was.
                    If System.IO.File.Exists(_filePath) Then System.IO.File.Delete(_filePath)
                    If _resizedImage Is Nothing Then
                        _myImage.Save(_filePath, System.Drawing.Imaging.ImageFormat.Bmp)
                    Else
                        _resizedImage.Save(_filePath, System.Drawing.Imaging.ImageFormat.Bmp)
                    End If
                    ' File.Copy without the overwrite flag throws if the target exists, so any old
                    ' copy is deleted first.
                    If System.IO.File.Exists(_Destination & System.IO.Path.GetFileName(_filePath)) Then IO.File.Delete(_Destination & System.IO.Path.GetFileName(_filePath))
                    System.IO.File.Copy(_filePath, IO.Path.Combine(_Destination, System.IO.Path.GetFileName(_filePath)))
                    ' _Destination becomes the full physical path that is stored in the
                    ' "<pField>_Path" column.
                    _Destination = _Destination & System.IO.Path.GetFileName(_filePath)
                Catch ex As Exception
                    Return "Selected file does not have proper permissions or file has been removed."
                End Try

                Dim strPath As String = _filePath
                ' The BMP just written is read back so its bytes can be stored in the database
                ' column.
                Dim _imageBytes As Byte() = System.IO.File.ReadAllBytes(strPath)

                Try
                    ' Column names are built from pField, so the table needs both pField and
                    ' "<pField>_Path" columns. The id column is selected so SqlCommandBuilder can
                    ' generate the UPDATE command.
                    _cmd = New SqlDataAdapter("SELECT id, " & pField & ", " & pField & "_Path FROM ol_client WHERE ol_client_id = @ol_client_id;", CType(HttpContext.Current.Session.Item("cnGlobal"), SqlConnection))
                    _cmd.SelectCommand.Parameters.AddWithValue("@ol_client_id", HttpContext.Current.Session.Item("gs_ol_client"))

                    _dt = New DataTable
                    _cb = New SqlCommandBuilder(_cmd)
                    Dim _dr As DataRow
                    _cmd.Fill(_dt)
                    ' If the client has no ol_client row, Rows(0) throws and the handler below
                    ' returns the exception message.
                    _dr = _dt.Rows(0)
                    With _dr
                        .BeginEdit()
                        _dr(pField) = _imageBytes
                        _dr(pField & "_Path") = _Destination
                        .EndEdit()
                    End With
                    _cmd.Update(_dt)
                Catch ex As Exception
                    Return ex.Message
                End Try
                Return Nothing
            Catch ex As Exception
                ' Compares exact exception types; GDI+ raises OutOfMemoryException when the file
                ' data is not a recognised image.
                If ex.GetType Is (New BadImageFormatException).GetType OrElse ex.GetType Is (New OutOfMemoryException).GetType Then
                    Return "Please select a correct picture format."
                Else
                    Return "Selected file does not have proper permissions or file has been removed."
                End If

            Finally
                ' Disposing first releases the lock FromFile holds, so the deletes below can
                ' succeed.
                If Not _resizedImage Is Nothing Then _resizedImage.Dispose()
                If Not _myImage Is Nothing Then _myImage.Dispose()
                Try
                    ' Removes both the uploaded temp file and the temp BMP; only the copy in the
                    ' Logos folder remains.
                    If System.IO.File.Exists(_tempFile) Then System.IO.File.Delete(_tempFile)
                    If System.IO.File.Exists(_filePath) Then System.IO.File.Delete(_filePath)
                Catch ex As Exception
                End Try

                If Not _cmd Is Nothing Then
                    _cmd.Dispose()
                End If

                _cmd = Nothing
                _dt = Nothing

                If Not _cb Is Nothing Then
                    _cb.Dispose()
                End If

                _cb = Nothing
            End Try
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Draws the whole source onto a new 24-bit bitmap of the requested size with bicubic
    ''' interpolation and copies the source DPI. It does not keep the aspect ratio by itself, so
    ''' callers pass proportional sizes. The format has no alpha, so transparent areas come out
    ''' white from the Clear call. The caller owns the returned bitmap and the source is not
    ''' disposed.
    ''' </summary>
    Public Function ff_ShrinkLogoImage(ByVal pImgSource As System.Drawing.Image, ByVal pImgWidth As Integer, ByVal pImgHeight As Integer, ByVal pHRes As Integer, ByVal pVRes As Integer) As System.Drawing.Image

        Dim lII_ImgSourceW As Integer = pImgSource.Width
        Dim lII_ImgSourceH As Integer = pImgSource.Height
        Dim lII_ImgSource_X As Integer = 0
        Dim lII_ImgSource_Y As Integer = 0

        Dim lII_RenderW As Integer
        Dim lII_RenderH As Integer

        Dim lII_RenderX As Integer = 0
        Dim lII_RenderY As Integer = 0

        lII_RenderW = pImgWidth
        lII_RenderH = pImgHeight


        Dim ImgDestination As System.Drawing.Bitmap = New System.Drawing.Bitmap(pImgWidth, pImgHeight, System.Drawing.Imaging.PixelFormat.Format24bppRgb)
        ImgDestination.SetResolution(pHRes, pVRes)

        Dim grp As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(ImgDestination)
        grp.Clear(System.Drawing.Color.White)
        grp.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic

        grp.DrawImage(pImgSource, New System.Drawing.Rectangle(lII_RenderX, lII_RenderY, lII_RenderW, lII_RenderH), New System.Drawing.Rectangle(lII_ImgSource_X, _
                        lII_ImgSource_Y, lII_ImgSourceW, lII_ImgSourceH), System.Drawing.GraphicsUnit.Pixel)

        grp.Dispose()

        Return ImgDestination
    End Function
    ''' <summary>
    ''' Sets the logo column to null for the client row and clears the image URL. The
    ''' "&lt;pField&gt;_Path" column and the file in Logos are not touched. The Fill call is outside
    ''' the Try, so database errors there propagate, while errors from Update are swallowed.
    ''' </summary>
    Public Sub fp_RemoveLogo(ByVal pField As String, ByRef imgLogo As Image)
        Dim _cmd As SqlDataAdapter
        Dim _dt As DataTable
        Dim _cb As SqlCommandBuilder
        Dim _dr As DataRow = Nothing

        _cmd = New SqlDataAdapter("SELECT id," & pField & " FROM ol_client WHERE ol_client_id = @ol_client_id;", CType(HttpContext.Current.Session.Item("cnGlobal"), SqlConnection))
        _cmd.SelectCommand.Parameters.AddWithValue("@ol_client_id", HttpContext.Current.Session.Item("gs_ol_client"))
        _dt = New DataTable
        _cb = New SqlCommandBuilder(_cmd)

        _cmd.Fill(_dt)

        If _dt.Rows.Count < 1 Then
            ' A row from NewRow is never added to the table, so when the client has no row, Update
            ' writes nothing.
            _dr = _dt.NewRow
        Else
            _dr = _dt.Rows(0)
        End If

        Try
            With _dr
                .BeginEdit()
                _dr(pField) = DBNull.Value
                .EndEdit()
            End With

            _cmd.Update(_dt)
            imgLogo.ImageUrl = ""

        Catch ex As Exception

        Finally
            ' The URL is cleared in Finally, so the control shows no logo even if the update
            ' failed.
            imgLogo.ImageUrl = ""
            _cmd.Dispose()
            _cmd = Nothing
            _dt = Nothing
            _cb.Dispose()
            _cb = Nothing
            _dr = Nothing

        End Try
    End Sub
    ''' <summary>
    ''' Adds tombstone rows to sync_deleted_items for events being deleted that the current user has
    ''' sync ids for, so each sync client can delete its copy. One query loads the user's sync id
    ''' mappings and another loads the events being deleted. Only events found in both get a row.
    ''' </summary>
    Public Sub gpAddIn_sync_deleted_items(ByVal pID As String, Optional ByVal pIsRecurrence As Boolean = False, Optional ByVal pExcludeEID As String = "", Optional ByVal isoutlookItem As Boolean = False, Optional ByVal ismasterRecord As Boolean = False)
        Dim ltblDeleteEvents As DataTable
        Dim ldr_event As DataRow
        Dim lsql_sync_deleted_items As String
        Dim adp_sync_deleted_items As SqlDataAdapter
        Dim dt_sync_deleted_items As DataTable
        Dim lrow_sync_deleted_items As DataRow
        Dim ctblevents As DataTable = Nothing
        Dim myconnection As SqlConnection = Nothing
        Dim rowmatch() As DataRow

        If Not ismasterRecord Then
            lsql_sync_deleted_items = "SELECT event_id, [sync_id_outlook], [sync_id_apple] ,[sync_id_entourage] FROM [user_sync_event] WHERE [user_id] = '" & System.Web.HttpContext.Current.Session.Item("gs_user_id").ToString & "' "
            ' For a recurrence, the mapping query is not filtered by event id; all of the user's
            ' mappings are loaded and matched in memory later.
            If pIsRecurrence = False Then
                lsql_sync_deleted_items += " AND event_id = " & pID
            End If
            ' isoutlookItem limits the mappings to events that have an Outlook sync id.
            If isoutlookItem = True Then
                lsql_sync_deleted_items += " And sync_id_outlook is not null "
            End If
            myconnection = HttpContext.Current.Session("cnGlobal")
            ctblevents = gf_GetDataTable2(myconnection, lsql_sync_deleted_items)    'condition added (and ismasterRecord = False)

            ' Picks either the single event or every occurrence of the recurrence, optionally
            ' skipping one. For example, pID "R1" with pExcludeEID "7" yields "event_id <> 7 AND
            ' event_recurrence_id = 'R1'".
            lsql_sync_deleted_items = "SELECT event_id from event where"
            If pIsRecurrence = False Then
                lsql_sync_deleted_items = lsql_sync_deleted_items & " event_id = " & pID & ";"
            Else
                If pExcludeEID <> "" Then
                    lsql_sync_deleted_items = lsql_sync_deleted_items & " event_id <> " & pExcludeEID & " AND "
                End If
                lsql_sync_deleted_items = lsql_sync_deleted_items & " event_recurrence_id = '" & pID & "';"
            End If
        End If
        myconnection = HttpContext.Current.Session("cnGlobal")
        ltblDeleteEvents = gf_GetDataTable2(myconnection, lsql_sync_deleted_items)


        ' WHERE 1 = 2 returns no rows but still loads the schema, so NewRow has the right columns
        ' and the command builder can generate the INSERT.
        lsql_sync_deleted_items = "SELECT * FROM sync_deleted_items WHERE 1 = 2;"

        adp_sync_deleted_items = New SqlDataAdapter(lsql_sync_deleted_items, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))

        dt_sync_deleted_items = New DataTable
        adp_sync_deleted_items.Fill(dt_sync_deleted_items)
        Dim builder_sync_deleted_items As New SqlCommandBuilder(adp_sync_deleted_items)

        If Not ltblDeleteEvents Is Nothing AndAlso ltblDeleteEvents.Rows.Count > 0 Then
            For Each ldr_event In ltblDeleteEvents.Rows
                ' Events with no sync mapping produce no tombstone.
                rowmatch = ctblevents.Select("event_id =" & ldr_event("event_id")) 'added at 24 feb 2016
                If Not rowmatch Is Nothing AndAlso rowmatch.Length > 0 Then
                    lrow_sync_deleted_items = dt_sync_deleted_items.NewRow
                    ' Each tombstone gets a new Guid key.
                    lrow_sync_deleted_items("sync_deleted_item_id") = Guid.NewGuid
                    lrow_sync_deleted_items("ol_client_id") = HttpContext.Current.Session.Item("gs_ol_client")
                    lrow_sync_deleted_items("item_type") = "Event"
                    lrow_sync_deleted_items("path") = ""
                    lrow_sync_deleted_items("sync_id_outlook") = rowmatch(0).Item("sync_id_outlook")
                    lrow_sync_deleted_items("sync_id_entourage") = rowmatch(0).Item("sync_id_entourage")
                    lrow_sync_deleted_items("sync_id_apple") = rowmatch(0).Item("sync_id_apple")
                    lrow_sync_deleted_items("event_id") = ldr_event("event_id")
                    ' Date and time are stored separately; the time is text from the server clock
                    ' in the current culture's short format.
                    lrow_sync_deleted_items("delete_date") = Now.Date
                    lrow_sync_deleted_items("delete_time") = Now.ToShortTimeString
                    lrow_sync_deleted_items("user_id") = HttpContext.Current.Session.Item("gs_user_id").ToString
                    dt_sync_deleted_items.Rows.Add(lrow_sync_deleted_items)
                End If

            Next
        End If

        ' Inserts all added rows in one call, and does nothing when none were added.
        adp_sync_deleted_items.Update(dt_sync_deleted_items)

    End Sub


    ''' <summary>
    ''' Restores the grid's selected row after a rebind using the session. It keeps the stored index
    ''' if that row still shows the stored user id in column 0. Otherwise it searches for that id,
    ''' then falls back to the current user's row, then to row 0. The new index and id are written
    ''' back to the session.
    ''' </summary>
    Public Sub gp_gridUserRefresh(ByRef gridUser As System.Web.UI.WebControls.DataGrid)
        Dim lint_match_index As Integer = -1
        ' Session values are compared late-bound as Object. ToString throws if the stored user id
        ' is missing, so the session items must be set before the first call.
        If System.Web.HttpContext.Current.Session("gridUser_SelectedIndex") > -1 AndAlso gridUser.Items.Count > System.Web.HttpContext.Current.Session("gridUser_SelectedIndex") AndAlso System.Web.HttpContext.Current.Session("gridUser_SelectedUserID").ToString = gridUser.Items(System.Web.HttpContext.Current.Session("gridUser_SelectedIndex")).Cells(0).Text Then
            lint_match_index = CInt(System.Web.HttpContext.Current.Session("gridUser_SelectedIndex"))
        Else
            Dim lint_self_index As Integer = -1
            Dim lint_tagged_user_index As Integer = -1
            Dim i As Integer
            For i = 0 To gridUser.Items.Count - 1
                If gridUser.Items(i).Cells(0).Text = System.Web.HttpContext.Current.Session("gridUser_SelectedUserID").ToString Then
                    lint_tagged_user_index = gridUser.Items(i).ItemIndex
                    Exit For
                ElseIf gridUser.Items(i).Cells(0).Text = System.Web.HttpContext.Current.Session("gs_user_id").ToString Then
                    lint_self_index = gridUser.Items(i).ItemIndex
                    If lint_tagged_user_index > -1 Then
                        Exit For
                    End If
                End If
            Next i
            If lint_tagged_user_index > -1 Then
                lint_match_index = lint_tagged_user_index
            ElseIf lint_self_index > -1 Then
                lint_match_index = lint_self_index
            End If
        End If

        ' An empty grid exits before any row is indexed, which leaves the stored session selection
        ' unchanged.
        If gridUser.Items.Count = 0 Then Exit Sub
        If lint_match_index = -1 Then
            lint_match_index = 0
        End If
        gridUser.SelectedIndex = lint_match_index
        System.Web.HttpContext.Current.Session.Item("gridUser_SelectedIndex") = gridUser.Items(lint_match_index).ItemIndex
        System.Web.HttpContext.Current.Session.Item("gridUser_SelectedUserID") = gridUser.Items(lint_match_index).Cells(0).Text
    End Sub
    ''' <summary>
    ''' Saves the upload without overwriting and returns True on success, or False with the reason
    ''' in pReturnMsg. In "HOST" mode pFolderPath is used as a physical path; otherwise it is mapped
    ''' with MapPath.
    ''' </summary>
    Public Function gp_AddFile(ByRef pFile As FileUpload, Optional ByVal pExt As String = "", Optional ByVal pFolderPath As String = "~\Reports\Custom", Optional ByRef pReturnMsg As String = "") As Boolean
        Try
            If Not pFolderPath.EndsWith("\") Then pFolderPath = pFolderPath & "\"
            If System.Web.HttpContext.Current.Session.Item("Mode") = "HOST" Then
                If Not System.IO.Directory.Exists(pFolderPath) Then System.IO.Directory.CreateDirectory(pFolderPath)
            Else
                If Not System.IO.Directory.Exists(System.Web.HttpContext.Current.Server.MapPath(pFolderPath)) Then
                    System.IO.Directory.CreateDirectory(System.Web.HttpContext.Current.Server.MapPath(pFolderPath))
                End If
            End If

            If pFile.FileName.Contains(".") = False Then
                pReturnMsg = "Please select a file of type " & pExt & ""
                Return False
            Else
                Dim _uploadName As String = IO.Path.GetFileName(pFile.FileName)
                ' Keeps only the name part of the client path and rejects names containing
                ' characters not allowed in file names.
                If String.IsNullOrEmpty(_uploadName) OrElse _uploadName.IndexOfAny(IO.Path.GetInvalidFileNameChars()) >= 0 Then
                    pReturnMsg = "Please select a file of type " & pExt & ""
                    Return False
                End If
                Dim _file As New IO.FileInfo(_uploadName)
                Dim _fileExtension As String = _file.Extension
                ' EndsWith is case-sensitive. With pExt ".rpc", "a.rpc" passes but "A.RPC" is
                ' rejected.
                If pExt <> "" AndAlso pExt.EndsWith(_fileExtension) = False Then
                    pReturnMsg = "Please select a file of type " & pExt & ""
                    Return False
                End If

                If pExt = ".rpc" Then
                    Dim _fileName As String
                    ' Drops the last four characters (".rpc") so the base name can be compared
                    ' case-insensitively with the reserved invoice names.
                    _fileName = _uploadName.Substring(0, _uploadName.Length - 4)
                    If _fileName.ToLower = "invoice type a" Or _fileName.ToLower = "invoice type b" Then
                        pReturnMsg = _fileName & " is a reserved name, please choose some other name."
                        Return False
                    End If
                End If

                ' The 50-character limit applies to the full name including the extension.
                If _uploadName.Length > 50 Then
                    pReturnMsg = "File name is too big, please rename it or use another file."
                    Return False
                Else
                    Dim _deleteFilePath As String
                    If System.Web.HttpContext.Current.Session.Item("Mode") = "HOST" Then
                        _deleteFilePath = pFolderPath & _uploadName
                    Else
                        _deleteFilePath = System.Web.HttpContext.Current.Server.MapPath(pFolderPath & _uploadName)
                    End If
                    ' An existing file is reported instead of replaced, which protects files
                    ' already in the folder.
                    If IO.File.Exists(_deleteFilePath) Then
                        pReturnMsg = "File with such name already exists in folder."
                        Return False
                    Else
                        If System.Web.HttpContext.Current.Session.Item("Mode") = "HOST" Then
                            pFile.SaveAs(pFolderPath & _uploadName)
                        Else
                            pFile.SaveAs(System.Web.HttpContext.Current.Server.MapPath(pFolderPath & _uploadName))
                        End If
                        pReturnMsg = "File saved in Custom folder."
                        Return True
                    End If
                End If
            End If
        Catch ex As Exception
            pReturnMsg = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Failures are silent, and a missing file is simply skipped, so callers cannot tell whether
    ''' anything was deleted.
    ''' </summary>
    Public Sub gp_DeleteFile(ByVal pPath As String)
        Try
            Dim _file As New IO.FileInfo(pPath)
            'set Full permission for ReportFile folder
            gp_ApplyFolderFilePermission(pPath)
            If _file.Exists Then _file.Delete()
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' pDDTemplate is typed Object, so the binding is late-bound and works for any list control
    ''' with these members. It lists the client's invoice templates (is_invoice 1 or 2), skipping
    ''' system-folder rows and treating a null flag as 0. The template id is the value and the title
    ''' is the text.
    ''' </summary>
    Public Sub gp_FillTemplateDD(ByRef pDDTemplate As Object)
        Dim lstrTemplateSQL As String
        Dim ltblTemplate As DataTable
        Dim myConnection As SqlConnection

        lstrTemplateSQL = "SELECT file_title, [file_name], pref_document_template_id FROM pref_document_template WHERE ol_client_id = " & HttpContext.Current.Session.Item("gs_ol_client") & " AND (is_invoice = 1 OR is_invoice = 2) AND ISNULL([is_system_folder],0) <> 1"
        myConnection = HttpContext.Current.Session.Item("cnGlobal")
        ltblTemplate = gf_GetDataTable2(myConnection, lstrTemplateSQL)

        pDDTemplate.DataSource = ltblTemplate
        pDDTemplate.DataValueField = "pref_document_template_id"
        pDDTemplate.DataTextField = "file_title"
        pDDTemplate.DataBind()
    End Sub

End Module
