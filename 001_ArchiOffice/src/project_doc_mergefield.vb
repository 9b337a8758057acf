' Fills merge placeholders written as <<...>> in an RTF file with values from the database, then
' overwrites the same file with the result. gf_ReplaceMergeFields drives the flow:
' parseMyTextUsingRegEx collects every tag, using CRTF2Text to strip RTF formatting from each
' tag's inner text, then sqlQueries picks and runs one SQL statement per group of recognised field
' names, and finally each tag is replaced by a value from the DataTable named after that
' statement's slot. The public properties must be set before the call, because they become the SQL
' parameters. State passes between steps through the placeholder array, which sqlQueries changes
' in place, and through table names of the form "Table" & slot index.
Imports ArchiOffice
Imports Microsoft.VisualBasic
Imports System
Imports System.IO
Imports System.IO.Stream
Imports System.Text.RegularExpressions
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.HttpContext

''' <summary>
''' Each public method can be called on its own, but gf_ReplaceMergeFields is the entry point that
''' ties the parsing, querying and replacing together for one file.
''' </summary>
Public Class project_doc_mergefield
    ''' <summary>
    ''' These properties become SQL parameters in sqlQueries, which replaces empty or Nothing IDs
    ''' with the all-zero GUID and an empty tab index with 1 before the queries run.
    ''' </summary>
    Public Property pContactID As String
    Public Property pTabIndex As String
    Public Property pDocID As String
    Public Property pUserID As String
    Public Property pProjID As String
    Public Property pDateFormat As String
    Public Property pPublish As Boolean

    ''' <summary>
    ''' Returns 0 when the file had no tags or when it was rewritten, and 1 when any step threw; the
    ''' file is changed only if every earlier step succeeded.
    ''' </summary>
    Public Function gf_ReplaceMergeFields(ByVal strFilePath As String) As Short
        ' The file is opened twice: once read-only to load its text, then again read-write to
        ' overwrite it with the merged text.
        Dim myRTFReader As FileStream
        Dim myRTFStream As FileStream
        Dim sw As StreamWriter
        Dim strPlaceholder As String
        Dim strTableName As String
        Dim strValue As String
        Dim strPhases As String
        Dim strPhaseBudgets As String
        Dim strPhaseFees As String
        Dim strPhasesNonHourly As String
        Dim strPhasesNonHourlyFees As String
        Dim strPhasesNonHourlyBudget As String
        Dim ds As New DataSet
        ' Filled ByRef by parseMyTextUsingRegEx and later changed in place by sqlQueries, which
        ' overwrites its last slot with a marker.
        Dim arrPlaceholders() As String = Nothing
        ' Never assigned in this method, so it stays False and the custom-field lookup below
        ' always runs.
        Dim blnCustomFields As Boolean

        Try
            'Parse the text document looking for markup text
            parseMyTextUsingRegEx(arrPlaceholders, strFilePath)

            ' No tags means nothing to merge, so the file is left untouched and success is
            ' reported.
            If arrPlaceholders Is Nothing OrElse arrPlaceholders.Length < 1 Then Return 0

            'Run sql statements to retrieve merge data
            ds = sqlQueries(arrPlaceholders)

            'Replace placeholder text <<>> with retrieved values
            myRTFReader = New FileStream(strFilePath, FileMode.Open, FileAccess.Read)
            ' The StreamReader uses its default encoding detection, and the text is written back
            ' later with the StreamWriter default encoding.
            Dim d As New StreamReader(myRTFReader)
            'Set the starting position at beginning of the file.
            d.BaseStream.Seek(0, SeekOrigin.Begin)
            'Read to the end of the file contents.
            Dim strFileContent As String = d.ReadToEnd()
            ' Closing the reader also closes myRTFReader, so the file is released before it is
            ' reopened for writing.
            d.Close()

            ' Tables are visited in slot order, so when two tables give a value for the same tag,
            ' the one with the lower slot replaces it first and later tables no longer find that
            ' tag text.
            For i As Integer = 0 To ds.Tables.Count - 1
                ' Slot 18 is the invoiced phase breakdown, where each row is one phase, so its
                ' values are joined across rows instead of being read from the first row.
                If ds.Tables(i).TableName = "Table18" Then
                    ' "\line " is the RTF line-break control word, so each phase appears on its
                    ' own line inside the document.
                    Dim strPhaseBudgetsList As String = "\line "
                    ' PhaseBudget and fees come back as VARCHAR from the slot 18 query, which is
                    ' why they are read as strings and then passed through currency formatting
                    ' with two decimals.
                    strPhaseBudgets = String.Join(strPhaseBudgetsList, (From myRow As DataRow In ds.Tables(i) Select AOCulture.gf_ApplyCurrencyFormat(myRow.Field(Of String)("PhaseBudget"), 2)).ToArray())
                    Dim strPhaseslist As String = "\line "
                    ' Indents each phase name with one tab per node_level, so a phase at
                    ' node_level 2 becomes two tab characters followed by its name, and a
                    ' top-level phase at level 0 gets no indent.
                    strPhases = String.Join(strPhaseslist, (From myRow As DataRow In ds.Tables(i) Select (New String(vbTab, myRow("node_level")) & myRow.Field(Of String)("phase_name"))).ToArray())

                    Dim strPhaseFeesList As String = "\line "
                    strPhaseFees = String.Join(strPhaseFeesList, (From myRow As DataRow In ds.Tables(i) Select AOCulture.gf_ApplyCurrencyFormat(myRow.Field(Of String)("fees"), 2)).ToArray())


                    Dim strPhasesNonHourlyList As String = "\line "
                    ' The three NonHourly lists keep only the rows whose flag_hourly_fee is 0, in
                    ' the same order as the full lists.
                    strPhasesNonHourly = String.Join(strPhasesNonHourlyList, (From myRow As DataRow In ds.Tables(i) Where myRow.Field(Of Int32)("flag_hourly_fee") = "0"
                                                                              Select (New String(vbTab, myRow("node_level")) & myRow.Field(Of String)("phase_name"))).ToArray())

                    Dim strPhasesNonHourlyBudgetList As String = "\line "
                    strPhasesNonHourlyBudget = String.Join(strPhasesNonHourlyBudgetList, (From myRow As DataRow In ds.Tables(i) Where myRow.Field(Of Int32)("flag_hourly_fee") = "0"
                                                                                          Select AOCulture.gf_ApplyCurrencyFormat(myRow.Field(Of String)("PhaseBudget"), 2)).ToArray())

                    Dim strPhasesNonHourlyFeesList As String = "\line "
                    strPhasesNonHourlyFees = String.Join(strPhasesNonHourlyFeesList, (From myRow As DataRow In ds.Tables(i) Where myRow.Field(Of Int32)("flag_hourly_fee") = "0"
                                                                                      Select AOCulture.gf_ApplyCurrencyFormat(myRow.Field(Of String)("fees"), 2)).ToArray())

                    For Each myplaceholder As String In arrPlaceholders
                        ' The key compared against field names is taken from the split entry when
                        ' it has more than two pieces, and otherwise the whole entry is used;
                        ' element 0, the raw text before the separator, rebuilds the exact tag as
                        ' it appears in the file.
                        strPlaceholder = If(myplaceholder.Split("|.").Length > 2, myplaceholder.Split("|.")(2), myplaceholder)
                        ' Replace swaps every occurrence of that exact tag text; Trim removes only
                        ' surrounding spaces and leaves the RTF control words in place.
                        If strPlaceholder = "ProjectPhases" Then strFileContent = Replace(strFileContent.ToString, "<<" & myplaceholder.Split("|.")(0) & ">>", Trim(strPhases))
                        If strPlaceholder = "ProjectPhasesBudget" Then strFileContent = Replace(strFileContent.ToString, "<<" & myplaceholder.Split("|.")(0) & ">>", Trim(strPhaseBudgets))

                        If strPlaceholder = "ProjectPhasesFees" Then strFileContent = Replace(strFileContent.ToString, "<<" & myplaceholder.Split("|.")(0) & ">>", Trim(strPhaseFees))

                        If strPlaceholder = "ProjectPhasesNonHourly" Then strFileContent = Replace(strFileContent.ToString, "<<" & myplaceholder.Split("|.")(0) & ">>", Trim(strPhasesNonHourly))

                        If strPlaceholder = "ProjectPhasesNonHourlyFees" Then strFileContent = Replace(strFileContent.ToString, "<<" & myplaceholder.Split("|.")(0) & ">>", Trim(strPhasesNonHourlyFees))

                        If strPlaceholder = "ProjectPhasesNonHourlyBudget" Then strFileContent = Replace(strFileContent.ToString, "<<" & myplaceholder.Split("|.")(0) & ">>", Trim(strPhasesNonHourlyBudget))
                    Next
                Else
                    ' Every other table is matched by column name, so one query row can fill many
                    ' different tags, one per column.
                    For j As Integer = 0 To ds.Tables(i).Columns.Count - 1
                        strTableName = ds.Tables(i).Columns(j).ColumnName
                        For Each myplaceholder As String In arrPlaceholders
                            strPlaceholder = If(myplaceholder.Split("|.").Length > 2, myplaceholder.Split("|.")(2), myplaceholder)
                            ' When the table has no rows, strValue stays empty and the tag is
                            ' still replaced, so it disappears from the document instead of
                            ' staying as literal <<...>> text.
                            If strPlaceholder = strTableName Then
                                strValue = ""
                                If ds.Tables(i).Rows.Count > 0 Then
                                    ' The document date is shown only if it parses as a date; it
                                    ' is reduced to a short date and then reformatted for the
                                    ' user's culture, and an unparseable value leaves the tag
                                    ' empty.
                                    If strTableName = "DocDate" Then
                                        Dim strDocDate As String = ds.Tables(i)(0)(strTableName).ToString()

                                        Dim dtDateTime As DateTime = Nothing
                                        If (DateTime.TryParse(strDocDate, dtDateTime) = True) Then
                                            dtDateTime = DateTime.Parse(ds.Tables(i)(0)(strTableName))
                                            strValue = AOCulture.gf_ApplyDateFormat(dtDateTime.ToShortDateString())
                                        End If
                                    ElseIf strTableName = "ContactList" Then
                                        ' All rows are used here, each prefixed by an RTF line
                                        ' break, so the value starts with a break and lists one
                                        ' contact name per line.
                                        For k As Integer = 0 To ds.Tables(i).Rows.Count - 1 Step 1
                                            strValue = strValue & "\line " & ds.Tables(i).Rows(k).Item(0).ToString()
                                        Next
                                    ElseIf strTableName = "FileName" Then
                                        ' Takes the name between the last backslash and the last
                                        ' dot of the path being merged, not the database value.
                                        ' For example, with "C:\docs\Letter.rtf" the backslash is
                                        ' at index 7 and the dot at index 14, so Substring(8, 6)
                                        ' gives "Letter".
                                        strValue = strFilePath.Substring((strFilePath.LastIndexOf("\") + 1), (strFilePath.LastIndexOf(".") - strFilePath.LastIndexOf("\") - 1))
                                    Else
                                        ' Any other column uses the first row only; queries that
                                        ' return several rows contribute only their first row to
                                        ' single-value tags.
                                        strValue = ds.Tables(i)(0)(strTableName).ToString()
                                    End If
                                End If

                                strFileContent = Replace(strFileContent.ToString, "<<" & myplaceholder.Split("|.")(0) & ">>", Trim(strValue))
                            End If

                            ' Custom fields come back as name/value rows rather than as columns,
                            ' so a tag matches a row whose first column equals the tag key, and
                            ' that row's second column is the value.
                            If blnCustomFields = False Then
                                If strTableName = "field_name" Then
                                    ' The scan stops at the first row whose name matches, so when
                                    ' names repeat only the first value in row order is used.
                                    For n As Integer = 0 To ds.Tables(i).Rows.Count - 1 Step 1
                                        Dim strcustomFieldName As String = ds.Tables(i).Rows(n).Item(0).ToString()
                                        Dim strcustomFieldValue As String = ds.Tables(i).Rows(n).Item(1).ToString()
                                        If strPlaceholder = strcustomFieldName Then
                                            strFileContent = Replace(strFileContent.ToString, "<<" & myplaceholder.Split("|.")(0) & ">>", Trim(strcustomFieldValue))
                                            Exit For
                                        End If
                                    Next
                                End If
                            End If
                        Next
                    Next
                End If

            Next

            ' The original file is reopened rather than a new file being created, so the merged
            ' result replaces the template in place.
            myRTFStream = New FileStream(strFilePath, FileMode.Open, FileAccess.ReadWrite)
            ' Truncating first means that when the merged text is shorter than the template, no
            ' leftover bytes from the old content remain at the end.
            myRTFStream.SetLength(0)
            sw = New StreamWriter(myRTFStream)
            ' WriteLine adds a line terminator after the content, so the file ends with one
            ' newline more than the merged text.
            sw.WriteLine(strFileContent)
            sw.Flush()

            Return 0

        Catch ex As Exception
            ' Any exception, whether in parsing, SQL or file I/O, is reduced to the code 1 and its
            ' details are not passed on.
            Return 1
        Finally
            ' The streams are closed here only when the writer exists, meaning the write stage was
            ' reached.
            If sw IsNot Nothing Then
                sw.Close()
                myRTFStream.Close()
                myRTFReader.Close()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Collects the inner text of every &lt;&lt;...&gt;&gt; tag into mergeFieldsArr in file order.
    ''' Each entry holds the raw inner text, the separator "|." and the RTF-stripped text, so
    ''' callers can both rebuild the exact tag and know which field it names.
    ''' </summary>
    Public Sub parseMyTextUsingRegEx(ByRef mergeFieldsArr() As String, ByVal fileToParse As String)

        Dim mystr As String = fileToParse

        ' The parameter is a file path; the same variable is reused to hold the file's whole text
        ' after reading.
        Dim myFileReader As New StreamReader(mystr)

        Dim myIndex As Integer = 0

        mystr = myFileReader.ReadToEnd()
        myFileReader.Close()


        ' (?s) lets a tag span line breaks, which happens when RTF wraps the text, and the lazy
        ' .*? stops at the first closing >> so that two tags on one line stay separate.
        Dim myPattern As String = "<<(?s)(.*?)>>"

        Dim rgx As Regex = New Regex(myPattern, RegexOptions.IgnoreCase)

        Dim myMatch As Match = rgx.Match(mystr)

        Do While (myMatch.Success)

            ' With no groups in the pattern, Captures holds just the whole match, so each match
            ' adds one entry.
            Dim myCaptures As CaptureCollection = myMatch.Captures

            For Each myCap As Capture In myCaptures

                ' The array is kept one slot longer than the entries written so far. After two
                ' matches it has length 3, with indices 0 and 1 filled and index 2 left as
                ' Nothing, and sqlQueries later puts its marker in that spare last slot.
                ReDim Preserve mergeFieldsArr(myIndex + 1)

                mergeFieldsArr(myIndex) = myCap.ToString

                mergeFieldsArr(myIndex) = mergeFieldsArr(myIndex).Replace("<<", "")
                mergeFieldsArr(myIndex) = mergeFieldsArr(myIndex).Replace(">>", "")
                ' For example, if the raw inner text is "\b ProjectName\b0 ", the stored entry
                ' becomes "\b ProjectName\b0 |.ProjectName".
                mergeFieldsArr(myIndex) = mergeFieldsArr(myIndex) & "|." & CRTF2Text(mergeFieldsArr(myIndex))
                myIndex = myIndex + 1
            Next
            myMatch = myMatch.NextMatch
        Loop

    End Sub

    ''' <summary>
    ''' Turns an RTF fragment into plain text by dropping brace groups and control words, while
    ''' keeping paragraph breaks, \'hh characters and escaped \, { and }. When nothing is left, the
    ''' input is returned unchanged.
    ''' </summary>
    Public Function CRTF2Text(ByVal sRTF As String) As String
        Dim iLen As Integer
        Dim i As Integer
        Dim c As String
        Dim sText As String
        ' Brace depth starts at 0 by default, and only characters found at depth 0 are kept, so
        ' any text inside a {...} group is dropped entirely.
        Dim iLevel As Short

        If sRTF = "" Then
            CRTF2Text = ""
            Exit Function
        End If


        c = String.Empty
        sText = String.Empty
        iLen = sRTF.Length

        ' Mid$ is 1-based, so i runs from 1 to the length, and the branches below move i forward
        ' to skip control words.
        For i = 1 To iLen
            c = Mid$(sRTF, i, 1)
            If c = "}" Then
                iLevel -= 1
            ElseIf c = "{" Then
                iLevel += 1
            ElseIf iLevel = 0 Then
                Dim bText As Boolean
                ' Bare CR and LF characters in RTF source are layout only, so they are never
                ' copied to the output.
                bText = Not c Like "[" & vbCrLf & "]"
                If c = "\" Then
                    ' \par followed by a space or CR becomes a carriage return; i then skips past
                    ' the control word and its single delimiter.
                    If Mid$(sRTF, i, 5) Like "\par[\ " & vbCr & "]" Then
                        c = vbCr
                        i = i + 3
                        If Mid$(sRTF, i, 1) <> "\" Then i = i + 1
                    ElseIf Mid$(sRTF, i, 2) Like "\'" Then
                        ' \'hh encodes one character as two hex digits, for example \'e9 becomes
                        ' the character with code 0xE9; i skips the four characters of the escape.
                        c = Mid$(sRTF, i + 2, 2)
                        c = Convert.ToChar(Convert.ToInt32(c, 16))
                        i = i + 3
                    Else
                        i = i + 1
                        c = Mid$(sRTF, i, 1)
                        ' A backslash before \, { or } is an escape, so that next character is
                        ' kept as literal text.
                        bText = c Like "[\{}]"
                        If Not bText Then
                            ' Any other control word, such as \b0, is skipped up to the next
                            ' backslash, brace, space or CR, or up to the end of the input.
                            Do Until i = iLen Or c Like "[\{} " & vbCr & "]"
                                i = i + 1
                                c = Mid$(sRTF, i, 1)
                            Loop
                        End If
                    End If
                End If
                If bText Then
                    sText += c
                ElseIf c Like "[\{}]" Then
                    ' When the skip stopped on a backslash or brace, i steps back one so the
                    ' loop's increment returns to that character and processes it as a new token.
                    i = i - 1
                End If
            End If
        Next i
        ' An input made only of control words or groups yields no text, so the original string is
        ' returned. Otherwise, for example, "\b Name\b0 " gives "Name".
        If sText = "" Then
            CRTF2Text = sRTF
        Else
            CRTF2Text = sText.Trim
        End If

    End Function


    ''' <summary>
    ''' Builds at most one SELECT per field group, each in a fixed slot, only for groups that some
    ''' tag names. It runs every built statement on the session connection, storing each result as
    ''' table "Table" &amp; slot.
    ''' </summary>
    Private Function sqlQueries(ByRef arrPlaceholders() As String) As DataSet
        Dim arrFieldNames() As String
        Dim intIndex As Integer
        ' There are 19 slots, one per query group; a slot left empty means no tag asked for that
        ' group, so its query is skipped.
        Dim arrsqlStatement() As String = {"", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", ""}
        Dim strPlaceholder As String
        Dim strFieldNameParams As String
        Dim sqlstring As String
        Dim sqlda As SqlDataAdapter
        Dim i As Integer
        Dim ds As New DataSet

        ' In VB, comparing a string with = treats Nothing as "", so both a null and an empty tab
        ' index become "1" here; the GUID checks below likewise catch empty strings as well as
        ' Nothing.
        If pTabIndex = String.Empty Then pTabIndex = 1
        If pDocID = Nothing Then pDocID = "00000000-0000-0000-0000-000000000000"
        If pUserID = Nothing Then pUserID = "00000000-0000-0000-0000-000000000000"
        If pProjID = Nothing Then pProjID = "00000000-0000-0000-0000-000000000000"

        ' Entries that are Nothing, such as the spare last slot the parser leaves, are skipped, so
        ' arrFieldNames holds only real tag keys.
        For Each myPlaceholder As String In arrPlaceholders
            If myPlaceholder = Nothing Then Continue For
            ReDim Preserve arrFieldNames(intIndex)
            arrFieldNames(intIndex) = If(myPlaceholder.Split("|.").Length > 2, myPlaceholder.Split("|.")(2), myPlaceholder)
            intIndex += 1
        Next
        ' One numbered parameter per key, so three keys give the IN list
        ' "@FieldName0,@FieldName1,@FieldName2"; the tag text itself is never placed in the SQL
        ' string.
        Dim arrFieldNameParams(arrFieldNames.Length - 1) As String
        For n As Integer = 0 To arrFieldNames.Length - 1
            arrFieldNameParams(n) = "@FieldName" & n
        Next
        strFieldNameParams = String.Join(",", arrFieldNameParams)
        sqlstring = "SELECT PPC.field_name,PC.field_value from pref_project_custom_field PPC inner join project_custom_field PC on PPC.pref_project_custom_field_id=PC.pref_project_custom_field_id where PPC.field_name in(" & strFieldNameParams & ") and  project_id=@ProjID"
        Dim strCustomField = sqlstring
        ' The spare last slot is replaced with this marker only after arrFieldNames is built, so
        ' the marker is not in the IN list but does reach the Select Case below and adds the
        ' custom-field query as slot 17. Because the array is passed ByRef, the caller also sees
        ' the marker.
        arrPlaceholders(arrPlaceholders.Length - 1) = "_customField"
        For Each myPlaceholder As String In arrPlaceholders
            strPlaceholder = If(myPlaceholder.Split("|.").Length > 2, myPlaceholder.Split("|.")(2), myPlaceholder)
            ' Each Case lists the aliases that its query returns as column names, since the caller
            ' matches tags to columns by name.
            Select Case strPlaceholder

                'Company Info
                Case "CompanyAddress1", "CompanyAddress2", "CompanyCity", "CompanyFax", "CompanyName", "CompanyPhone", "CompanyZipcode", "CompanyState", "CompanyCountry", "CurrentDateLong", "CurrentDate"
                    ' The empty-string guard builds each statement once, no matter how many of its
                    ' tags appear in the document.
                    If arrsqlStatement(0) = "" Then
                        arrsqlStatement(0) = "SELECT ol_client.address1 'CompanyAddress1', ol_client.address2 'CompanyAddress2', ol_client.city 'CompanyCity', ol_client.fax 'CompanyFax', ol_client.company_name 'CompanyName', ol_client.phone 'CompanyPhone', ol_client.zip 'CompanyZipcode', ol_client.state 'CompanyState', ol_client.country 'CompanyCountry', "
                        ' The long date follows the culture's date order, putting the month name
                        ' first for MM/DD/YYYY and the day first for DD/MM/YYYY. Both dates are
                        ' taken from the web server clock and put into the SQL as string literals.
                        If AOCulture.MyCulture.DateFormat.ToUpper = "MM/DD/YYYY" Then
                            arrsqlStatement(0) += "'" & AOCulture.gf_ConvertToSystemDate(System.DateTime.Now.ToString).ToString("MMMM dd, yyyy") & "' "
                        ElseIf AOCulture.MyCulture.DateFormat.ToUpper = "DD/MM/YYYY" Then
                            arrsqlStatement(0) += " '" & AOCulture.gf_ConvertToSystemDate(System.DateTime.Now.ToString).ToString("dd MMMM, yyyy") & "' "
                        End If
                        arrsqlStatement(0) += " as 'CurrentDateLong', '" & AOCulture.ApplyFormat(Date.Now.ToShortDateString, AOCulture.Format.AODate) & "' As CurrentDate FROM ol_client WHERE ol_client.ol_client_id = 1"
                    End If

                    'Contact info
                Case "Acct#", "ContactAddress1", "ContactAddress2", "ContactCity", "ContactCompany", "CC_ContactCompany", "ContactFirstName", "ContactLastName", "ContactState", "ContactZipcode", "ContactCountry", "ContactSal", "ContactFax", "CC_ContactCompanyFax", "ContactPhone", "ContactCellular", "ContactEmail", "ContactFullName", "ContactTitle"
                    If arrsqlStatement(1) = "" Then
                        arrsqlStatement(1) = "SELECT TOP 1 contact.job_title as 'ContactTitle', contact.account_number 'Acct#', address.address1 'ContactAddress1', address.address2 'ContactAddress2', address.city 'ContactCity',  address.company_name 'ContactCompany',address.company_name 'CC_ContactCompany', address.first_name 'ContactFirstName', address.last_name 'ContactLastName',  address.state 'ContactState', address.zip 'ContactZipcode', address.country 'ContactCountry', address.salutation 'ContactSal', " & "(SELECT TOP 1 communications.description FROM communications WHERE communications.address_id = address.address_id AND communications.system_type_id = 2 ORDER BY communications.sort_order ASC ) as 'ContactFax', (SELECT TOP 1 communications.description FROM communications WHERE communications.address_id = address.address_id AND communications.system_type_id = 2 ORDER BY communications.sort_order ASC ) as 'CC_ContactCompanyFax', " & "( SELECT TOP 1 communications.description FROM communications WHERE communications.address_id = address.address_id AND communications.system_type_id = 1 ORDER BY communications.sort_order ASC ) as 'ContactPhone', " & "(SELECT TOP 1 communications.description FROM communications WHERE communications.address_id = address.address_id AND communications.system_type_id = 6 ORDER BY communications.sort_order ASC ) as 'ContactCellular', " & " ( SELECT TOP 1 communications.description FROM communications WHERE communications.address_id = address.address_id AND communications.system_type_id = 4 ORDER BY communications.sort_order ASC ) as 'ContactEmail', RTRIM(ISNULL(address.salutation,'') + ' ' + ISNULL(address.first_name,'') + ' ' + ISNULL(address.middle_initial,'') + ' ' + ISNULL(address.last_name,'')) as 'ContactFullName' FROM address LEFT OUTER JOIN contact ON address.contact_id = contact.contact_id WHERE address.contact_id =  "
                        ' When an explicit contact is given, the address on the chosen tab is
                        ' used; otherwise the document's default contact is used, with its mailing
                        ' address or the chosen tab.
                        If pContactID <> "" Then
                            arrsqlStatement(1) += "@ContactID AND (address.tab_number = @TabIndex)"
                        Else
                            arrsqlStatement(1) += "(SELECT document_contact.contact_id FROM document_contact WHERE document_contact.document_id =  @DocID AND document_contact.is_default_contact = 1 AND document_contact.ol_client_id = 1 ) AND (address.mailing_flag = 1 OR address.tab_number = @TabIndex)"
                        End If
                    End If

                    'Address info
                Case "Address1", "Address", "Address2", "City", "Company", "FirstName", "LastName", "Zip", "State", "Country", "Fax", "Phone"
                    If arrsqlStatement(2) = "" Then
                        arrsqlStatement(2) = "SELECT TOP 1 address.address1 'Address1',address.address1 'Address', address.address2 'Address2', address.city 'City', address.company_name 'Company', address.first_name 'FirstName', address.last_name 'LastName', address.zip 'Zip', address.state 'State', address.country 'Country', (SELECT TOP 1 communications.description FROM communications WHERE communications.address_id = address.address_id AND communications.system_type_id = 2 ORDER BY communications.sort_order ASC )  as 'Fax', ( SELECT TOP 1 communications.description FROM communications WHERE communications.address_id = address.address_id AND communications.system_type_id = 1 ORDER BY communications.sort_order ASC ) as 'Phone' FROM address WHERE address.contact_id = "
                        If pContactID <> "" Then
                            arrsqlStatement(2) += "@ContactID AND (address.tab_number = @TabIndex)"
                        Else
                            arrsqlStatement(2) += "(SELECT document_contact.contact_id FROM document_contact WHERE document_contact.document_id =  @DocID AND document_contact.is_default_contact = 1 AND document_contact.ol_client_id = 1 ) AND (address.mailing_flag = 1 OR address.tab_number = @TabIndex)"
                        End If
                    End If

                    'Document Info
                Case "DocTitle", "DocDescription", "DocDate", "DocCreationDate", "DocCreationTime", "Filename", "FileName"
                    If arrsqlStatement(3) = "" Then
                        arrsqlStatement(3) = "SELECT document.title 'DocTitle', document.description 'DocDescription', document.document_date 'DocDate', document.create_date 'DocCreationDate', document.create_date 'DocCreationTime', document.title 'FileName' FROM document WHERE document.document_id = @DocID"
                    End If

                    'User Info
                Case "UserName", "UserFirstName", "UserLastName", "UserTitle", "UserPhone", "UserPhoneExt", "UserEmail"
                    If arrsqlStatement(4) = "" Then
                        arrsqlStatement(4) = "SELECT u.clc_user_name 'UserName', address.first_name 'UserFirstName', address.last_name 'UserLastName', contact.job_title 'UserTitle', ( SELECT TOP 1 communications.description FROM communications WHERE communications.address_id = address.address_id AND communications.system_type_id = 1 ORDER BY communications.sort_order ASC ) as 'UserPhone', ( SELECT TOP 1 communications.extension FROM communications WHERE communications.address_id = address.address_id AND communications.system_type_id = 12 ORDER BY communications.sort_order ASC ) as 'UserPhoneExt', ( SELECT TOP 1 communications.description FROM communications WHERE communications.address_id = address.address_id AND communications.system_type_id = 4 ORDER BY communications.sort_order ASC ) as 'UserEmail' FROM [user_table] u, contact, address WHERE u.user_id = @UserID AND contact.contact_id = u.contact_id AND address.contact_id = u.contact_id AND address.tab_number = @TabIndex"
                    End If

                    'Project Info
                Case "ProjectName", "ProjectNumber", "ProjectPrincipal", "ProjectLeader", "ProjectOriginator", "ProjectType", "AccountNo", "ProjectAddress1", "ProjectAddress2", "ProjectCity", "ProjectState", "ProjectZip", "ProjectCountry", "ProjectManager", "LeadAE", "OtherAE", "Environmental", "MEP", "VerbalReportDue", "PerCostSectionsDue", "DraftReportDue", "ReportDue"
                    If arrsqlStatement(5) = "" Then
                        arrsqlStatement(5) = "SELECT TOP 1 project.project_name 'ProjectName', project.project_number 'ProjectNumber', project.sequence_nr, project.clc_project_principle_name 'ProjectPrincipal', project.clc_project_leader_name 'ProjectLeader', project.clc_contact_name 'ProjectOriginator',  project.clc_project_type_name 'ProjectType', contact.account_number 'AccountNo', project_address.project_address1 'ProjectAddress1', project_address.project_address2 'ProjectAddress2', project_address.project_city 'ProjectCity', project_address.project_state 'ProjectState', project_address.project_zip 'ProjectZip', project_address.project_country 'ProjectCountry', (SELECT TOP 1 u.clc_user_name FROM project_member pm, [user_table] u WHERE pm.user_id = u.user_id AND project.project_id = pm.project_id AND (pm.member_role = 'ProjectManager' OR pm.member_role = 'Project Manager') ) AS ProjectManager, (SELECT TOP 1 c.contact_name FROM project_contact pc, contact c WHERE pc.contact_id = c.contact_id AND project.project_id = pc.project_id AND pc.contact_role =  'LeadAE' ) AS LeadAE,(SELECT TOP 1 c.contact_name FROM project_contact pc, contact c WHERE pc.contact_id = c.contact_id AND project.project_id = pc.project_id AND pc.contact_role = 'OtherAE' ) AS  OtherAE, (SELECT TOP 1 c.contact_name FROM project_contact pc, contact c WHERE pc.contact_id = c.contact_id AND project.project_id = pc.project_id AND pc.contact_role = 'Environmental' ) AS  Environmental, (SELECT TOP 1 c.contact_name FROM project_contact pc, contact c WHERE pc.contact_id = c.contact_id AND project.project_id = pc.project_id AND pc.contact_role = 'MEP' ) AS MEP, (SELECT TOP 1 CONVERT(VARCHAR(8), e.event_date, 1) FROM [event] e WHERE e.project_id = project.project_id AND e.event_type_id = '00000001-0000-0000-0000-000000000000' AND e.name = 'VerbalReportDue' ) AS VerbalReportDue, (SELECT TOP 1 CONVERT(VARCHAR(8), e.event_date, 1) FROM [event] e WHERE e.project_id = project.project_id AND e.event_type_id = '00000001-0000-0000-0000-000000000000' AND (e.name = 'PerCostSectionsDue' OR e.name = 'Per Cost Sections Due') ) AS PerCostSectionsDue, (SELECT TOP 1 CONVERT(VARCHAR(8), e.event_date, 1) FROM [event] e WHERE e.project_id = project.project_id AND e.event_type_id = '00000001-0000-0000-0000-000000000000' AND (e.name = 'DraftReportDue' OR e.name = 'Draft Report Due') ) AS DraftReportDue, (SELECT TOP 1 CONVERT(VARCHAR(8), e.event_date, 1) FROM [event] e WHERE e.project_id = project.project_id AND e.event_type_id = '00000001-0000-0000-0000-000000000000' AND (e.name = 'ReportDue' OR e.name = 'Report Due') ) AS ReportDue FROM address, contact, project LEFT OUTER JOIN project_address ON project_address.project_id = project.project_id LEFT OUTER JOIN project_misc ON project.project_id = project_misc.project_id WHERE project.project_id = @ProjID AND address.contact_id = project.contact_id AND (address.mailing_flag = 1 OR address.tab_number = 1) AND contact.contact_id = address.contact_id "
                    End If

                    'Customer Info
                Case "CustomerAddress1", "CustomerAddress2", "CustomerCity", "CustomerState", "CustomerZipcode", "CustomerFirst", "CustomerLast", "CustomerTitle", "CustomerSal", "CustomerCountry", "CustomerName", "CustomerFax", "CustomerPhone", "CustomerEmail"
                    If arrsqlStatement(6) = "" Then
                        arrsqlStatement(6) = "SELECT TOP 1 address.address1 'CustomerAddress1', address.address2 'CustomerAddress2', address.city 'CustomerCity', address.state 'CustomerState', address.zip 'CustomerZipcode', address.first_name 'CustomerFirst', address.last_name 'CustomerLast', contact.job_title 'CustomerTitle', address.salutation 'CustomerSal', address.country 'CustomerCountry', RTRIM(address.salutation + ' ' + address.first_name + ' ' + address.last_name) as 'CustomerName', ( SELECT TOP 1 communications.description FROM communications WHERE communications.address_id = address.address_id AND communications.system_type_id = 2 ORDER BY communications.sort_order ASC) as 'CustomerFax', " & "(SELECT TOP 1 communications.description FROM communications WHERE communications.address_id = address.address_id AND communications.system_type_id = 1 ORDER BY communications.sort_order ASC ) as 'CustomerPhone', " & "(SELECT TOP 1 communications.description FROM communications WHERE communications.address_id = address.address_id AND communications.system_type_id = 4 ORDER BY communications.sort_order ASC ) as 'CustomerEmail' FROM project, address, contact WHERE project.project_id = @ProjID AND project.contact_id = contact.contact_id  AND address.contact_id = project.contact_id AND (address.mailing_flag = 1 OR address.tab_number = 1)"
                    End If

                    'Project Publication

                Case "title", "author", "page_number", "url", "publication_year", "publication_name", "description"

                    ' Publication fields are queried only when pPublish is True; otherwise these
                    ' tags get no table and stay in the document unreplaced.
                    If pPublish = True Then
                        If arrsqlStatement(7) = "" Then
                            arrsqlStatement(7) = "SELECT TOP 10 project_publication.title, project_publication.author, project_publication.page_number, project_publication.url, project_publication.publication_year, project_publication.publication_name, project_publication.description FROM project_publication  WHERE project_publication.project_id = " & "@ProjID AND project_publication.flag_use = 1 ORDER BY project_publication.sort_order ASC, project_publication.project_publication_id ASC"
                        End If
                    End If

                    'Project Members
                Case "Role", "user_bio", "clc_user_name"
                    If arrsqlStatement(8) = "" Then
                        arrsqlStatement(8) = "SELECT TOP 10 pm.member_role as 'Role',  pm.user_bio, u.clc_user_name FROM project_member pm LEFT OUTER JOIN [user_table] u ON pm.user_id = u.user_id WHERE pm.project_id = @ProjID AND pm.flag_use_for_proposal = 1 ORDER BY pm.sort_order ASC, pm.project_member_id ASC "
                    End If

                    'Project Awards
                Case "name", "award_year"
                    If arrsqlStatement(9) = "" Then
                        arrsqlStatement(9) = "SELECT TOP 10 project_award.name, project_award.award_year, project_award.description FROM project_award WHERE project_award.project_id = @ProjID AND project_award.flag_use = 1 ORDER BY project_award.sort_order ASC, project_award.project_award_id ASC"
                    End If

                    'Project Custom Fields
                Case "field_name"
                    If arrsqlStatement(10) = "" Then
                        arrsqlStatement(10) = "SELECT (SELECT pref_project_custom_field.field_name FROM pref_project_custom_field WHERE pref_project_custom_field.pref_project_custom_field_id = project_custom_field.pref_project_custom_field_id ), project_custom_field.field_value FROM project_custom_field WHERE project_custom_field.project_id = @ProjID ORDER BY project_custom_field.sort_order ASC, project_custom_field.pref_project_custom_field_id ASC"
                    End If

                    'Project Misc Data
                Case "ProjectComletedYear", "DateCompleted", "ProjectCompletedDate", "ConstructionCost", "ProjectConstructionCost", "ConstructionGross", "ProjectBuildingArea", "ConstructionGrossUnits", "DescriptionLong", "DescriptionShort", "ProjectSiteArea", "SiteworkGross", "ProjectSizeArea", "ProjectStartDate", "ProjectMisc", "SiteWorkUnits"
                    If arrsqlStatement(11) = "" Then
                        arrsqlStatement(11) = "SELECT project_misc.completed_year 'ProjectComletedYear', project_misc.completion_date 'DateCompleted', project_misc.completion_date 'ProjectCompletedDate', project_misc.construction_cost 'ConstructionCost', project_misc.construction_cost 'ProjectConstructionCost', project_misc.construction_measure 'ConstructionGross', project_misc.construction_measure 'ProjectBuildingArea',  project_misc.construction_unit 'ConstructionGrossUnits', project_misc.description_long 'DescriptionLong', project_misc.description_short 'DescriptionShort', project_misc.sitework_measurement 'SiteworkGross', project_misc.sitework_measurement 'ProjectSizeArea', CONVERT(VARCHAR(20), project_misc.sitework_measurement) + ' ' + project_misc.sitework_unit  'ProjectSiteArea', project_misc.start_date 'ProjectStartDate', project_misc.misc 'ProjectMisc', project_misc.sitework_unit 'SiteWorkUnits' FROM project_misc WHERE project_misc.project_id =  @ProjID"
                    End If

                    'Project Phases
                Case "PhaseName", "PhaseFees", "PhaseBudget"
                    If arrsqlStatement(12) = "" Then
                        arrsqlStatement(12) = "SELECT pp.phase_name AS PhaseName, " & "COALESCE(pp.clc_invoiced_fees_fixed,0) + COALESCE(pp.clc_invoiced_fees_hourly,0) AS PhaseFees, " & "COALESCE(pp.clc_budget_fees_fixed,0) + COALESCE(pp.clc_budget_fees_hourly,0) AS PhaseBudget " & "FROM project_phase pp " & "WHERE pp.project_id =  @ProjID " & "ORDER BY pp.sort_order Asc"
                    End If

                    'Project Phases Non-Hourly
                Case "PhasesNonHourly", "PhaseNonHourlyFees", "PhaseNonHourlyBudget"
                    If arrsqlStatement(13) = "" Then
                        arrsqlStatement(13) = "SELECT pp.phase_name AS PhasesNonHourly, " & "COALESCE(pp.clc_invoiced_fees_fixed,0) AS PhaseNonHourlyFees, " & "COALESCE(pp.clc_budget_fees_fixed,0) AS PhaseNonHourlyBudget " & "FROM project_phase pp " & "WHERE pp.project_id =  @ProjID AND (pp.flag_hourly_fee IS NULL OR pp.flag_hourly_fee = 0) " & "ORDER BY pp.sort_order ASC "
                    End If

                    'ContactList - for {Recipient Name} co-opt
                Case "contact_id", "Name", "last_name", "first_name"
                    If arrsqlStatement(14) = "" Then
                        arrsqlStatement(14) = "SELECT DISTINCT c.contact_id, c.company_name 'CompanyName', RTRIM(a.salutation + ' ' + a.first_name + ' ' + a.last_name) as 'Name', (SELECT TOP 1 communications.description FROM communications WHERE communications.address_id = a.address_id AND communications.system_type_id = 2 ORDER BY communications.sort_order ASC ) as 'Fax', a.last_name, a.first_name FROM document_contact dc INNER JOIN contact c ON dc.contact_id = c.contact_id LEFT OUTER JOIN address a ON dc.contact_id = a.contact_id AND (a.mailing_flag = 1 OR a.tab_number = 1) WHERE dc.document_id = @DocID AND dc.ol_client_id = 1 AND dc.is_default_contact IS NULL ORDER BY a.last_name ASC, a.first_name ASC, c.company_name ASC"
                    End If
                Case "ContactList"
                    If arrsqlStatement(15) = "" Then
                        arrsqlStatement(15) = "SELECT contact.contact_name as ContactList FROM contact   INNER JOIN document_contact  ON contact.contact_id=document_contact.contact_id WHERE document_contact.document_id=@DocID"
                    End If
                Case "SequenceNo"

                    ' Slots 16 and 17 have no guard and are simply set again to the same text each
                    ' time their tag is seen.
                    arrsqlStatement(16) = "SELECT sequence_nr as SequenceNo FROM document WHERE document_id = @DocID"

                    'Project custom fields
                Case "_customField"
                    arrsqlStatement(17) = strCustomField
                    'Phases with Total Fee or Budget
                Case "ProjectPhases", "ProjectPhasesBudget", "ProjectPhasesFees", "ProjectPhasesNonHourly", "ProjectPhasesNonHourlyFees", "ProjectPhasesNonHourlyBudget"
                    If arrsqlStatement(18) = "" Then
                        ' Groups invoice line items by phase, so fees is the sum of invoiced
                        ' amounts per phase, and phases without line items are left out by the
                        ' inner join. PhaseBudget uses the hourly or the fixed budget depending on
                        ' the phase's hourly flag, and every value is converted to VARCHAR, which
                        ' the caller reads as strings.
                        arrsqlStatement(18) = "SELECT MAX(phase_name) AS phase_name, " & "case when MAX(ISNULL(flag_hourly_fee, 0)) =1 THEN CONVERT(VARCHAR(20), MAX(budget_fees_hourly)) ELSE CONVERT(VARCHAR(20), MAX(budget_fees_fixed)) END AS PhaseBudget" & ", MAX(ISNULL(node_level, 0)) AS node_level, MAX(flag_hourly_fee) AS flag_hourly_fee, MAX(flag_hourly_fee) AS flag_hourly_fee, " & "CONVERT(VARCHAR(20), SUM(amount)) AS fees from project_phase " & "INNER JOIN invoice_lineitems IL ON project_phase.project_phase_id=IL.project_phase_id " & "WHERE project_phase.project_id = @ProjID GROUP BY IL.project_phase_id ORDER BY MAX(invoice_sort_order) "
                    End If
            End Select
        Next

        ' The command text starts empty and is set for each statement below; when Fill is given a
        ' closed connection, it opens and closes that connection itself.
        sqlda = New SqlDataAdapter("", CType(Current.Session("cnGlobal"), SqlConnection))
        ' One parameter set is shared by every statement, so each query may use any of these
        ' names.
        sqlda.SelectCommand.Parameters.AddWithValue("@ProjID", pProjID)
        sqlda.SelectCommand.Parameters.AddWithValue("@DocID", pDocID)
        sqlda.SelectCommand.Parameters.AddWithValue("@UserID", pUserID)
        sqlda.SelectCommand.Parameters.AddWithValue("@ContactID", If(pContactID, String.Empty))
        sqlda.SelectCommand.Parameters.AddWithValue("@TabIndex", pTabIndex)
        For n As Integer = 0 To arrFieldNames.Length - 1
            sqlda.SelectCommand.Parameters.AddWithValue("@FieldName" & n, arrFieldNames(n))
        Next
        For i = 0 To arrsqlStatement.Length - 1
            If arrsqlStatement(i) <> "" Then
                sqlda.SelectCommand.CommandText = arrsqlStatement(i)
                ' The table name carries the slot index, which the caller uses to recognise
                ' Table18; tables are added in slot order.
                sqlda.Fill(ds, "Table" & i)
            End If
        Next

        Return ds

    End Function


End Class
