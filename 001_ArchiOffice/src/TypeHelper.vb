' Moves data between DataRows, plain objects and SqlCommands by reflection.
' gf_FillObjectProperties copies row values into properties of the same name.
' gf_InitilizeUpdateCommand goes the other way, building an UPDATE statement with one parameter
' per listed property and relying on gf_SetPrmSQlTypeAndValue for each type and null value.
' gf_GetDataTable and gf_SetSessionListID read Current.Session, so they need a live request with
' session state.
Imports System.Web
Imports System.Web.HttpContext
Imports System.Data.SqlClient
Imports System.Web.SessionState
Imports System.Reflection

Public Class TypeHelper
    ''' <summary>
    ''' Columns are matched to properties by exact, case-sensitive name. Columns with no such
    ''' property, and DBNull cells, are skipped, so those properties keep their current values.
    ''' </summary>
    Public Shared Sub gf_FillObjectProperties(ByRef _obj As Object, _datarow As DataRow)
        ' A failing SetValue, such as an Int64 cell going into an Int32 property, is passed over,
        ' and the loop moves on to the next column.
        On Error Resume Next
        Dim _objType As Type = _obj.GetType

        Dim props As PropertyInfo() = _objType.GetProperties()
        For Each _col As DataColumn In _datarow.Table.Columns
            If (_datarow(_col) Is DBNull.Value) Then Continue For
            Dim cName As String = _col.ColumnName
            Dim pi As PropertyInfo = _objType.GetProperty(cName)
            If pi IsNot Nothing Then
                pi.SetValue(_obj, _datarow(_col))
            End If
        Next
    End Sub


    Public Shared Sub gf_SetPrmSQlTypeAndValue(ByVal classObject As Object, ByVal ObjectProperty As PropertyInfo, ByRef prmsqltype As SqlDbType, ByRef _prmvalue As Object)
        Dim _objvalue As Object
        ' The first matching branch wins. Because FullName is searched with Contains, a
        ' Nullable(Of Integer) property also maps to Int. Any type with no branch leaves
        ' prmsqltype as passed in.
        If ObjectProperty.PropertyType.FullName.Contains("System.Int32") Then
            prmsqltype = SqlDbType.Int
            _objvalue = ObjectProperty.GetValue(classObject, Nothing)
        ElseIf ObjectProperty.PropertyType.FullName.Contains("System.Guid") Then
            prmsqltype = SqlDbType.UniqueIdentifier
        ElseIf ObjectProperty.PropertyType.FullName.Contains("System.DateTime") Then
            prmsqltype = SqlDbType.DateTime
        ElseIf ObjectProperty.PropertyType.FullName.Contains("System.Double") Then
            prmsqltype = SqlDbType.Decimal
        ElseIf ObjectProperty.PropertyType.FullName.Contains("System.String") Then
            prmsqltype = SqlDbType.NVarChar
        End If

        _objvalue = ObjectProperty.GetValue(classObject, Nothing)
        ' A string that is Nothing or empty becomes DBNull.Value, so "" is written as NULL.
        If prmsqltype = SqlDbType.NVarChar Then
            If _objvalue Is Nothing OrElse String.IsNullOrEmpty(_objvalue.ToString) Then
                _prmvalue = DBNull.Value
            Else
                _prmvalue = _objvalue
            End If
        ElseIf prmsqltype <> SqlDbType.Variant Then
            If _objvalue Is Nothing Then
                _prmvalue = DBNull.Value
            Else
                _prmvalue = _objvalue
            End If
        End If
    End Sub

    Public Shared Sub gf_InitilizeUpdateCommand(ByRef _cmd As SqlCommand, tablename As String, Fields As String, updatebycolumn As String, ByVal classObject As Object)
        'the fields is seperated by , ex: "custid,custname"

        Dim cls_type As Type = classObject.GetType            'the _item is the class who contains the updatebycolumn property

        'Update CRM_CUST set custcompany=@custcompany, custcountry=@custcountry where custid=@custid
        Dim Fields_Array As String() = Fields.Split(","c)
        Dim sqlcmd_str As New System.Text.StringBuilder("Update " & tablename & " set ")


        Dim prmsqltype As Data.SqlDbType = SqlDbType.Variant 'the type we use in the sql command
        Dim _objvalue As Object = DBNull.Value 'used to get the value of the property
        For Each FieldX As String In Fields_Array
            Dim PI As PropertyInfo = cls_type.GetProperty(FieldX.Trim)
            If PI IsNot Nothing Then
                ' Resetting per field stops the previous field's type from carrying over to an
                ' unmapped type such as Boolean, which keeps Variant and the value set on the next
                ' line.
                prmsqltype = SqlDbType.Variant
                _objvalue = If(PI.GetValue(classObject, Nothing), DBNull.Value)
                sqlcmd_str.Append(FieldX.Trim & "=@" & FieldX.Trim & " ,")
                gf_SetPrmSQlTypeAndValue(classObject, PI, prmsqltype, _objvalue)
                Dim _prm As New SqlParameter
                _prm.SqlDbType = prmsqltype
                _prm.ParameterName = "@" & FieldX.Trim
                _prm.Value = _objvalue
                _cmd.Parameters.Add(_prm)
            End If
        Next
        ' Every clause ends in " ,", so only the final comma becomes a space. For example,
        ' custname,custcountry gives "Update CRM_CUST set custname=@custname
        ' ,custcountry=@custcountry  " before the where clause.
        sqlcmd_str.Replace(",", " ", sqlcmd_str.Length - 1, 1)
        sqlcmd_str.Append(" where " & updatebycolumn & "=@" & updatebycolumn)

        _cmd.CommandText = sqlcmd_str.ToString
    End Sub

    ''' <summary>
    ''' With the trail, the result keeps maxLength - 3 characters plus " ...", so 20 gives 17 + 4 =
    ''' 21 characters. maxLength must be at least 3 when appendtrail is True. Nothing and DBNull
    ''' return "".
    ''' </summary>
    Public Shared Function TruncateString(ByVal strText As Object, ByVal maxLength As Integer, Optional ByVal appendtrail As Boolean = True) As String
        If IsDBNull(strText) OrElse strText Is Nothing Then Return ""
        ' An empty string returns "". Any other object is measured through its ToString.
        If String.IsNullOrEmpty(strText) Then Return strText.ToString
        If strText.ToString.Length > maxLength AndAlso appendtrail <> False Then
            Return strText.ToString.Substring(0, maxLength - 3) & " ..."
        ElseIf strText.ToString.Length > maxLength AndAlso appendtrail = False Then
            Return strText.ToString.Substring(0, maxLength)
        Else
            Return strText
        End If
    End Function

    Public Shared Function gf_GetDataTable(ByVal sqlQuery As String) As DataTable
        Try
            Dim da As New SqlDataAdapter(sqlQuery, New SQLNative().ConnectionString)
            Dim dt As New DataTable("DataTable")
            ' The timeout comes from the AOCommandTimeOut session value when it is set, otherwise
            ' it is 30 seconds. Fill opens and closes the connection itself.
            da.SelectCommand.CommandTimeout = If(Current.Session("AOCommandTimeOut") IsNot Nothing, Current.Session("AOCommandTimeOut"), 30)
            da.Fill(dt)
            Return dt
        Catch ex As SqlException
            Throw ex
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Public Shared Function gf_GetDataTable(ByVal sqlcommand As SqlClient.SqlCommand) As DataTable
        Try
            Dim dt As New DataTable("DataTable")
            ' Any connection already set on the command is replaced by a new one built from
            ' SQLNative's connection string.
            sqlcommand.Connection = New SqlConnection(New SQLNative().ConnectionString)
            Dim da As New SqlDataAdapter(sqlcommand)
            da.SelectCommand.CommandTimeout = If(Current.Session("AOCommandTimeOut") IsNot Nothing, Current.Session("AOCommandTimeOut"), 30)
            da.Fill(dt)
            Return dt
        Catch ex As SqlException
            Throw ex
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Shared Sub gf_SetSessionListID(ByRef dataSource As Object, ByVal PK As String, ByVal sessionName As String, Optional ByVal idSeperator As String = ",")
        Try
            Dim dt As DataTable = Nothing
            If TypeOf (dataSource) Is DataTable Then
                dt = DirectCast(dataSource, DataTable)
            ElseIf TypeOf (dataSource) Is DataView Then
                dt = DirectCast(dataSource, DataView).Table
            End If

            ' A dataSource that is neither a DataTable nor a DataView leaves dt as Nothing. Like
            ' an empty table, it stores Guid.Empty's string.
            If dt Is Nothing OrElse dt.Rows.Count = 0 Then
                Current.Session(sessionName) = Guid.Empty.ToString
            ElseIf dt.Rows.Count > 0 Then
                ' Each PK value is quoted and joined, giving for example "'<guid1>','<guid2>'",
                ' and a null Guid? yields ''. A PK column that isn't a Guid throws, and the empty
                ' Catch then leaves the session value unchanged.
                Dim listids As String = String.Join(idSeperator, dt.AsEnumerable().Select(Function(d) ("'" & d.Field(Of Guid?)(PK).ToString & "'")).ToArray)
                If Not String.IsNullOrEmpty(listids) Then
                    Current.Session(sessionName) = listids
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

End Class
