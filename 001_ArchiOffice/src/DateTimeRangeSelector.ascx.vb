Imports ArchiOffice

Partial Class DateTimeRangeSelector
    Inherits System.Web.UI.UserControl
    ''' <summary>
    ''' Backing fields filled by the setters; Page_Load copies them into the text boxes.
    ''' </summary>
    Dim _fromeDate As Nullable(Of Date)
    Dim _toDate As Nullable(Of Date)
    Dim _ddRange As String
    Enum DateType
        FromDate
        ToDate
        Both
    End Enum
    ''' <summary>
    ''' The setter clears the selection and then selects the item with the matching value; an
    ''' unknown value leaves nothing selected and the exception is swallowed, but _ddRange still
    ''' keeps the value.
    ''' </summary>
    Public Property ddRange As String
        Get
            _ddRange = ddlrange.SelectedItem.Value
            Return _ddRange
        End Get
        Set(value As String)
            Try
                ddlrange.SelectedIndex = -1
                ddlrange.Items.FindByValue(value).Selected = True

            Catch ex As Exception

            End Try
            _ddRange = value

        End Set
    End Property
    ''' <summary>
    ''' Each read re-parses the text box through the culture conversion; empty or unparseable text
    ''' gives Nothing.
    ''' </summary>
    Public Property FromDate As Nullable(Of Date)
        Get
            Try
                If Not String.IsNullOrEmpty(txtfromdate.Text) Then
                    _fromeDate = Date.Parse(AOCulture.gf_ConvertToSystemDate(txtfromdate.Text))
                    Return _fromeDate
                Else
                    Return Nothing
                End If
            Catch ex As Exception
                _fromeDate = Nothing
                Return Nothing
            End Try
        End Get
        Set(value As Nullable(Of Date))
            ' A value is kept only when it has a value and its text parses back as a date;
            ' otherwise the field and the text box are cleared.
            If _fromeDate Is Nothing Then _fromeDate = New Date
            If value.HasValue AndAlso Date.TryParse(value.Value, _fromeDate) Then
                _fromeDate = value
            Else
                _fromeDate = Nothing
                txtfromdate.Text = ""


            End If
            ' Calling Page_Load directly writes the new value into the text box now instead of
            ' waiting for the next Load.
            Page_Load(Nothing, Nothing)
        End Set
    End Property
    Public Property ToDate As Nullable(Of Date)
        Get
            Try
                If Not String.IsNullOrEmpty(txttodate.Text) Then
                    _toDate = Date.Parse(AOCulture.gf_ConvertToSystemDate(txttodate.Text))
                    Return _toDate
                Else
                    Return Nothing
                End If
            Catch ex As Exception
                _toDate = Nothing
                Return Nothing
            End Try
        End Get
        Set(value As Nullable(Of Date))
            If _toDate Is Nothing Then _toDate = New Date
            If value.HasValue AndAlso Date.TryParse(value.Value, _toDate) Then
                _toDate = value
            Else
                _toDate = Nothing
                txttodate.Text = ""


            End If
            Page_Load(Nothing, Nothing)
        End Set
    End Property
    ''' <summary>
    ''' Stored in a text box as "True" or "False"; Page_Load uses "True" to choose the culture date
    ''' format over ToShortDateString.
    ''' </summary>
    Public WriteOnly Property PostBackRequired As Boolean

        Set(value As Boolean)
            txtPostback.Text = value

        End Set

    End Property
    ''' <summary>
    ''' A text box is only overwritten when its backing field holds a date, so an empty field leaves
    ''' the typed text untouched.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        If Not _fromeDate Is Nothing Then
            If txtPostback.Text = "True" Then
                txtfromdate.Text = AOCulture.gf_ApplyDateFormat(_fromeDate.Value)
            Else
                txtfromdate.Text = _fromeDate.Value.ToShortDateString
            End If
        End If
        If Not _toDate Is Nothing Then
            If txtPostback.Text = "True" Then
                txttodate.Text = AOCulture.gf_ApplyDateFormat(_toDate.Value)
            Else
                txttodate.Text = _toDate.Value.ToShortDateString
            End If
        End If
        AOCulture.gf_AddDateFormatInfo(Me)

    End Sub

    ''' <summary>Fills the from and to dates from the selected range (gp_selStaticDate).</summary>
    Public Sub fnPopulateDateRangeValues()
        Dim ld_Start, ld_End As DateTime
        ' gp_selStaticDate fills ld_Start and ld_End by reference for the chosen range; the
        ' property setters then push them into the text boxes.
        gp_selStaticDate(ddRange, ld_Start, ld_End)
        FromDate = ld_Start
        ToDate = ld_End
    End Sub

    ''' <summary>
    ''' Writes raw text without parsing; DateType.Both is ignored here.
    ''' </summary>
    Public Sub lf_SetTextBoxDate(ByVal datetype As DateType, ByVal value As String)

        Select Case datetype
            Case DateType.FromDate
                txtfromdate.Text = value
            Case DateType.ToDate
                txttodate.Text = value

        End Select

    End Sub
    ''' <summary>
    ''' Clears only the text boxes; the backing fields keep their dates, so a later Page_Load call
    ''' writes them back.
    ''' </summary>
    Public Sub lf_Clear(ByVal datetype As DateType)

        Select Case datetype
            Case DateType.FromDate
                txtfromdate.Text = ""
            Case DateType.ToDate
                txttodate.Text = ""
            Case DateType.Both
                txtfromdate.Text = ""
                txttodate.Text = ""
        End Select

    End Sub

End Class
