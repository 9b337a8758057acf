' Maps one row of the tax table onto nullable fields and saves it through a SqlDataAdapter whose
' commands come from a SqlCommandBuilder, over the session connection "cnGlobal". Insert_tax adds
' a row, and Update_tax changes the row with a given key. Both copy only the fields that have been
' set, so an update can change a few columns and keep the rest. Delete_tax sends a DELETE through
' SQLNative. The shared Get_Tax reads tax rows without needing an instance, picking its source
' with the TaxFrom enum.
Imports System.Data.SqlClient
Imports System.Web


Public Class tax


	''' <summary>
	''' These are recreated by each Insert_tax or Update_tax call and are not reused across calls.
	''' </summary>
	Private _ds_tax As DataSet
	Private _da_tax As SqlDataAdapter
	Private _cmdBuilder As SqlCommandBuilder

	Private _tax_id As Guid
	Public Property tax_id() As Guid
		Get
			Return _tax_id
		End Get
		Set(ByVal Value As Guid)
			_tax_id = Value
		End Set
	End Property

	''' <summary>
	''' The getters of Nullable-backed properties read .Value, so a property that was never assigned
	''' throws InvalidOperationException when read.
	''' </summary>
	Private _ol_client_id As Nullable(Of Integer)
	Public Property ol_client_id() As Integer
		Get
			Return _ol_client_id.Value
		End Get
		Set(ByVal Value As Integer)
			_ol_client_id = Value
		End Set
	End Property

	Private _federal_tax_id_number As String
	Public Property federal_tax_id_number() As String
		Get
			Return _federal_tax_id_number
		End Get
		Set(ByVal Value As String)
			_federal_tax_id_number = Value
		End Set
	End Property

	Private _state_tax_id_number As String
	Public Property state_tax_id_number() As String
		Get
			Return _state_tax_id_number
		End Get
		Set(ByVal Value As String)
			_state_tax_id_number = Value
		End Set
	End Property

	Private _tax_method As String
	Public Property tax_method() As String
		Get
			Return _tax_method
		End Get
		Set(ByVal Value As String)
			_tax_method = Value
		End Set
	End Property

	Private _flat_rate_percent As Nullable(Of Double)
	Public Property flat_rate_percent() As Double
		Get
			Return _flat_rate_percent.Value
		End Get
		Set(ByVal Value As Double)
			_flat_rate_percent = Value
		End Set
	End Property

	Private _rate1_percent As Nullable(Of Double)
	Public Property rate1_percent() As Double
		Get
			Return _rate1_percent.Value
		End Get
		Set(ByVal Value As Double)
			_rate1_percent = Value
		End Set
	End Property

	Private _rate2_percent As Nullable(Of Double)
	Public Property rate2_percent() As Double
		Get
			Return _rate2_percent.Value
		End Get
		Set(ByVal Value As Double)
			_rate2_percent = Value
		End Set
	End Property

	Private _time_slip_rate_percent As Nullable(Of Double)
	Public Property time_slip_rate_percent() As Double
		Get
			Return _time_slip_rate_percent.Value
		End Get
		Set(ByVal Value As Double)
			_time_slip_rate_percent = Value
		End Set
	End Property

	Private _expense_slip_rate_percent As Nullable(Of Double)
	Public Property expense_slip_rate_percent() As Double
		Get
			Return _expense_slip_rate_percent.Value
		End Get
		Set(ByVal Value As Double)
			_expense_slip_rate_percent = Value
		End Set
	End Property

	Private _tax_label1 As String
	Public Property tax_label1() As String
		Get
			Return _tax_label1
		End Get
		Set(ByVal Value As String)
			_tax_label1 = Value
		End Set
	End Property

	Private _tax_label2 As String
	Public Property tax_label2() As String
		Get
			Return _tax_label2
		End Get
		Set(ByVal Value As String)
			_tax_label2 = Value
		End Set
	End Property

	Private _time_slip_rate_is_default As Nullable(Of Integer)
	Public Property time_slip_rate_is_default() As Integer
		Get
			Return _time_slip_rate_is_default.Value
		End Get
		Set(ByVal Value As Integer)
			_time_slip_rate_is_default = Value
		End Set
	End Property

	Private _expense_slip_rate_is_default As Nullable(Of Integer)
	Public Property expense_slip_rate_is_default() As Integer
		Get
			Return _expense_slip_rate_is_default.Value
		End Get
		Set(ByVal Value As Integer)
			_expense_slip_rate_is_default = Value
		End Set
	End Property

	Private _qblinkid As String
	Public Property qblinkid() As String
		Get
			Return _qblinkid
		End Get
		Set(ByVal Value As String)
			_qblinkid = Value
		End Set
	End Property

	Private _modify_date As Nullable(Of Date)
	Public Property modify_date() As Date
		Get
			Return _modify_date.Value
		End Get
		Set(ByVal Value As Date)
			_modify_date = Value
		End Set
	End Property


	''' <summary>
	''' Resets all fields to "unset": Nullable fields have no value, Strings are Nothing and tax_id
	''' is Guid.Empty.
	''' </summary>
	Public Sub New()
		fpSetVariableToNothing()
	End Sub


	Private Sub fpSetVariableToNothing()

		_tax_id = Nothing
		_ol_client_id = Nothing
		_federal_tax_id_number = Nothing
		_state_tax_id_number = Nothing
		_tax_method = Nothing
		_flat_rate_percent = Nothing
		_rate1_percent = Nothing
		_rate2_percent = Nothing
		_time_slip_rate_percent = Nothing
		_expense_slip_rate_percent = Nothing
		_tax_label1 = Nothing
		_tax_label2 = Nothing
		_time_slip_rate_is_default = Nothing
		_expense_slip_rate_is_default = Nothing
		_qblinkid = Nothing
		_modify_date = Nothing

	End Sub
	''' <summary>
	''' Inserts one row built from the set fields and returns True. Failures surface as exceptions,
	''' not as False.
	''' </summary>
	Public Function Insert_tax() As Boolean

		' The always-false filter loads only the schema, so NewRow has every column and no
		' existing rows are fetched.
		_da_tax = New SqlDataAdapter("SELECT * FROM tax WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))

		_ds_tax = New DataSet()
		_da_tax.Fill(_ds_tax)
		' The builder derives the INSERT and UPDATE commands from the SELECT, so it has to be
		' created before Update is called.
		_cmdBuilder = New SqlCommandBuilder(_da_tax)
		Dim drNewRow As DataRow = _ds_tax.Tables(0).NewRow
		drNewRow.BeginEdit()


		' Guid.Empty means "not set" here, so an empty tax_id leaves the column at the row
		' default.
		If _tax_id <> Nothing Then
			drNewRow("tax_id") = _tax_id
		End If

		If _ol_client_id.HasValue Then
			drNewRow("ol_client_id") = _ol_client_id
		End If

		If _federal_tax_id_number IsNot Nothing Then
			drNewRow("federal_tax_id_number") = _federal_tax_id_number
		End If

		If _state_tax_id_number IsNot Nothing Then
			drNewRow("state_tax_id_number") = _state_tax_id_number
		End If

		If _tax_method IsNot Nothing Then
			drNewRow("tax_method") = _tax_method
		End If

		' Only rates that hold a value are stored. For example, setting flat_rate_percent = 7.5
		' and nothing else writes 7.5 to flat_rate_percent and leaves rate1_percent and
		' rate2_percent at the row defaults.
		If _flat_rate_percent.HasValue Then
			drNewRow("flat_rate_percent") = _flat_rate_percent
		End If

		If _rate1_percent.HasValue Then
			drNewRow("rate1_percent") = _rate1_percent
		End If

		If _rate2_percent.HasValue Then
			drNewRow("rate2_percent") = _rate2_percent
		End If

		If _time_slip_rate_percent.HasValue Then
			drNewRow("time_slip_rate_percent") = _time_slip_rate_percent
		End If

		If _expense_slip_rate_percent.HasValue Then
			drNewRow("expense_slip_rate_percent") = _expense_slip_rate_percent
		End If

		If _tax_label1 IsNot Nothing Then
			drNewRow("tax_label1") = _tax_label1
		End If

		If _tax_label2 IsNot Nothing Then
			drNewRow("tax_label2") = _tax_label2
		End If

		If _time_slip_rate_is_default.HasValue Then
			drNewRow("time_slip_rate_is_default") = _time_slip_rate_is_default
		End If

		If _expense_slip_rate_is_default.HasValue Then
			drNewRow("expense_slip_rate_is_default") = _expense_slip_rate_is_default
		End If

		If _qblinkid IsNot Nothing Then
			drNewRow("qblinkid") = _qblinkid
		End If

		If _modify_date.HasValue Then
			drNewRow("modify_date") = _modify_date
		End If

		drNewRow.EndEdit()
		' Adding the row marks it Added, which is what makes Update generate an INSERT.
		_ds_tax.Tables(0).Rows.Add(drNewRow)

		_da_tax.Update(_ds_tax)

		Return True

	End Function


	''' <summary>
	''' Fetches the row whose tax_id equals p_id and returns False if there is none. Otherwise it
	''' overwrites the set fields of the first row, saves it and returns True.
	''' </summary>
	Public Function Update_tax(ByVal p_id As Guid) As Boolean

		_da_tax = New SqlDataAdapter("SELECT * FROM tax WHERE tax_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))

		_ds_tax = New DataSet()
		_da_tax.Fill(_ds_tax)
		_cmdBuilder = New SqlCommandBuilder(_da_tax)
		' No matching row, so nothing is written.
		If _ds_tax.Tables(0).Rows.Count = 0 Then
			Return False
		End If
		Dim drNewRow As DataRow = _ds_tax.Tables(0).Rows(0)
		drNewRow.BeginEdit()


		' A set tax_id that differs from p_id changes the stored key.
		If _tax_id <> Nothing Then
			drNewRow("tax_id") = _tax_id
		End If

		If _ol_client_id.HasValue Then
			drNewRow("ol_client_id") = _ol_client_id
		End If

		If _federal_tax_id_number IsNot Nothing Then
			drNewRow("federal_tax_id_number") = _federal_tax_id_number
		End If

		If _state_tax_id_number IsNot Nothing Then
			drNewRow("state_tax_id_number") = _state_tax_id_number
		End If

		If _tax_method IsNot Nothing Then
			drNewRow("tax_method") = _tax_method
		End If

		' Unset fields keep their stored values. For example, setting only rate2_percent = 2.5
		' saves 2.5 there and leaves the labels and other rates as they were loaded.
		If _flat_rate_percent.HasValue Then
			drNewRow("flat_rate_percent") = _flat_rate_percent
		End If

		If _rate1_percent.HasValue Then
			drNewRow("rate1_percent") = _rate1_percent
		End If

		If _rate2_percent.HasValue Then
			drNewRow("rate2_percent") = _rate2_percent
		End If

		If _time_slip_rate_percent.HasValue Then
			drNewRow("time_slip_rate_percent") = _time_slip_rate_percent
		End If

		If _expense_slip_rate_percent.HasValue Then
			drNewRow("expense_slip_rate_percent") = _expense_slip_rate_percent
		End If

		If _tax_label1 IsNot Nothing Then
			drNewRow("tax_label1") = _tax_label1
		End If

		If _tax_label2 IsNot Nothing Then
			drNewRow("tax_label2") = _tax_label2
		End If

		If _time_slip_rate_is_default.HasValue Then
			drNewRow("time_slip_rate_is_default") = _time_slip_rate_is_default
		End If

		If _expense_slip_rate_is_default.HasValue Then
			drNewRow("expense_slip_rate_is_default") = _expense_slip_rate_is_default
		End If

		If _qblinkid IsNot Nothing Then
			drNewRow("qblinkid") = _qblinkid
		End If

		If _modify_date.HasValue Then
			drNewRow("modify_date") = _modify_date
		End If

		drNewRow.EndEdit()

		' The edits leave the row Modified, so Update runs the generated UPDATE for it.
		_da_tax.Update(_ds_tax)

		Return True

	End Function


	''' <summary>
	''' Returns False when ExecuteSql returns 0 for the DELETE, and True otherwise.
	''' </summary>
	Public Function Delete_tax(ByVal p_id As Guid) As Boolean

		Dim l_strsql As String

		l_strsql = "DELETE FROM tax WHERE tax_id = '" & p_id.ToString & "';"

		Dim clsNative As New SQLNative
		If clsNative.ExecuteSql(l_strsql, False) = 0 Then
			Return False
		End If

		Return True

	End Function

	''' <summary>
	''' Selects the source table for Get_Tax: TaxTable is 0 and PrefJobCodeTable is 1.
	''' </summary>
	Public Enum TaxFrom
		TaxTable = 0
		PrefJobCodeTable = 1
	End Enum
	''' <summary>
	''' Shared, so it can be called without a tax instance.
	''' </summary>
	Public Shared Function Get_Tax(ByVal pTaxFrom As TaxFrom, Optional ByVal pPrefJobCode As String = "") As DataTable
		Dim strsql As String
		Dim dt As New DataTable
		Try
			If pTaxFrom = tax.TaxFrom.TaxTable Then
				strsql = "SELECT * FROM tax"
				' For TaxTable, every tax row is read through mdlData.gf_GetDataTable2 on the
				' session connection.
				dt = mdlData.gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), strsql)
			Else
				strsql = "SELECT * FROM tax"
			End If

			Return dt
		Catch ex As Exception
			' Any exception gives Nothing rather than an empty table, so callers have to test for
			' Nothing before using the result.
			Return Nothing
		End Try
	End Function
End Class
