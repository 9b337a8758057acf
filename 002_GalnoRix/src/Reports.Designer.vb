Imports System.IO

Partial Public Class Reports
    Inherits System.Web.UI.Page

    Private Sub fnCustomiseSPParameters(Optional ByRef sql As SQLNative = Nothing, Optional ByRef sSql As String = "")
        Try
            Dim dicReportParams As New Dictionary(Of String, String)
            Dim strRepParent As String = gf_ExecuteQueryScalar("select parent_id from report where report_id = '" & Session("Reports_report_id") & "' and user_id = '" & Session("gs_user_id").ToString & "'", Session("cnGlobal"))
            Dim strSearchQuery As String = gf_ExecuteQueryScalar("select foundset_pks from report_filters where report_id = '" & Session("Reports_report_id") & "' and user_id = '" & Session("gs_user_id").ToString & "'", Session("cnGlobal"))
            If String.IsNullOrEmpty(strSearchQuery) Then strSearchQuery = "" Else strSearchQuery = strSearchQuery.ToUpper

            If strSearchQuery.Contains(" WHERE ") Then strSearchQuery = strSearchQuery.Substring(strSearchQuery.IndexOf(" WHERE "))

            Select Case strRepParent
                Case "00000065-0000-0000-0000-000000000000"
                    'contact
                    Dim strParam As String
                    'name
                    If strSearchQuery.IndexOf("CONTACT.CONTACT_NAME") > -1 Then
                        strParam = "CONTACT.CONTACT_NAME"
                        Call fnGetReportParameter(strSearchQuery, dicReportParams, strParam)
                    End If
                    If strSearchQuery.IndexOf("CONTACT.COMPANY_NAME") > -1 Then
                        strParam = "CONTACT.COMPANY_NAME"
                        Call fnGetReportParameter(strSearchQuery, dicReportParams, strParam)
                    End If
                    If strSearchQuery.IndexOf("CONTACT.JOB_TITLE") > -1 Then
                        strParam = "CONTACT.JOB_TITLE"
                        Call fnGetReportParameter(strSearchQuery, dicReportParams, strParam)
                    End If
                    If strSearchQuery.IndexOf("CONTACT.CONTACT_TYPE") > -1 Then
                        strParam = "CONTACT.CONTACT_TYPE"
                        Call fnGetReportParameter(strSearchQuery, dicReportParams, strParam)
                    End If
                    If strSearchQuery.IndexOf("ADDRESS.DIRECTORY_FLAG") > -1 Then
                        strParam = "ADDRESS.DIRECTORY_FLAG"
                        Call fnGetReportParameter(strSearchQuery, dicReportParams, strParam)
                    End If
                    If strSearchQuery.IndexOf("ADDRESS.BILLING_FLAG") > -1 Then
                        strParam = "ADDRESS.BILLING_FLAG"
                        Call fnGetReportParameter(strSearchQuery, dicReportParams, strParam)
                    End If
                    If strSearchQuery.IndexOf("ADDRESS.MAILING_FLAG") > -1 Then
                        strParam = "ADDRESS.MAILING_FLAG"
                        Call fnGetReportParameter(strSearchQuery, dicReportParams, strParam)
                    End If

                    For Each strParameter As String In dicReportParams.Keys
                        Select Case strParameter
                            Case "CONTACT.CONTACT_NAME"
                                sql.AddParameter("@Name", SqlDbType.NChar, dicReportParams(strParameter))
                            Case "CONTACT.COMPANY_NAME"
                                sql.AddParameter("@Company", SqlDbType.NChar, dicReportParams(strParameter))
                            Case "CONTACT.JOB_TITLE"
                                sql.AddParameter("@Title", SqlDbType.NChar, dicReportParams(strParameter))
                            Case "CONTACT.CONTACT_TYPE"
                                sql.AddParameter("@Type", SqlDbType.NChar, dicReportParams(strParameter))
                            Case "ADDRESS.DIRECTORY_FLAG"
                                sql.AddParameter("@Directory", SqlDbType.NChar, dicReportParams(strParameter))
                            Case "ADDRESS.BILLING_FLAG"
                                sql.AddParameter("@Billing", SqlDbType.NChar, dicReportParams(strParameter))
                            Case "ADDRESS.MAILING_FLAG"
                                sql.AddParameter("@Mailing", SqlDbType.NChar, dicReportParams(strParameter))
                        End Select
                    Next
                Case "00000067-0000-0000-0000-000000000000"
                    'project
                    If strSearchQuery.IndexOf("PROJECT.PROJECT_NUMBER") > -1 Then
                        Dim strParam As String = "PROJECT.PROJECT_NUMBER"
                        Call fnGetReportParameter(strSearchQuery, dicReportParams, strParam)
                    End If
                    If strSearchQuery.IndexOf("PROJECT.PROJECT_NAME") > -1 Then
                        Dim strParam As String = "PROJECT.PROJECT_NAME"
                        Call fnGetReportParameter(strSearchQuery, dicReportParams, strParam)
                    End If
                    If strSearchQuery.IndexOf("PROJECT.STATUS") > -1 Then
                        Dim strParam As String = "PROJECT.STATUS"
                        Call fnGetReportParameter(strSearchQuery, dicReportParams, strParam)
                    End If
                    If strSearchQuery.IndexOf("PROJECT.PRINCIPLE_ID") > -1 Then
                        Dim strParam As String = "PROJECT.PRINCIPLE_ID"
                        Call fnGetReportParameter(strSearchQuery, dicReportParams, strParam)
                    End If
                    If strSearchQuery.IndexOf("PROJECT.PROJECT_LEADER_ID") > -1 Then
                        Dim strParam As String = "PROJECT.PROJECT_LEADER_ID"
                        Call fnGetReportParameter(strSearchQuery, dicReportParams, strParam)
                    End If
                    For Each strParameter As String In dicReportParams.Keys
                        Select Case strParameter
                            Case "PROJECT.PROJECT_NUMBER"
                                sql.AddParameter("@ProjectNo", SqlDbType.NChar, dicReportParams(strParameter))
                            Case "PROJECT.PROJECT_NAME"
                                sql.AddParameter("@ProjectName", SqlDbType.NChar, dicReportParams(strParameter))
                            Case "PROJECT.STATUS"
                                sql.AddParameter("@ProjectStatus", SqlDbType.NChar, dicReportParams(strParameter))
                            Case "PROJECT.PRINCIPLE_ID"
                                sql.AddParameter("@Principal", SqlDbType.NChar, dicReportParams(strParameter))
                            Case "PROJECT.PROJECT_LEADER_ID"
                                sql.AddParameter("@Leader", SqlDbType.NChar, dicReportParams(strParameter))
                        End Select
                    Next
                Case "00000068-0000-0000-0000-000000000000"
                    'invoice
                    If strSearchQuery.IndexOf("PROJECT.PROJECT_NUMBER") > -1 Then
                        Dim strParam As String = "PROJECT.PROJECT_NUMBER"
                        Call fnGetReportParameter(strSearchQuery, dicReportParams, strParam)
                    End If
                    If strSearchQuery.IndexOf("PROJECT.PROJECT_NAME") > -1 Then
                        Dim strParam As String = "PROJECT.PROJECT_NAME"
                        Call fnGetReportParameter(strSearchQuery, dicReportParams, strParam)
                    End If
                    If strSearchQuery.IndexOf("PROJECT.STATUS") > -1 Then
                        Dim strParam As String = "PROJECT.STATUS"
                        Call fnGetReportParameter(strSearchQuery, dicReportParams, strParam)
                    End If
                    If strSearchQuery.IndexOf("PROJECT.PRINCIPLE_ID") > -1 Then
                        Dim strParam As String = "PROJECT.PRINCIPLE_ID"
                        Call fnGetReportParameter(strSearchQuery, dicReportParams, strParam)
                    End If
                    If strSearchQuery.IndexOf("PROJECT.PROJECT_LEADER_ID") > -1 Then
                        Dim strParam As String = "PROJECT.PROJECT_LEADER_ID"
                        Call fnGetReportParameter(strSearchQuery, dicReportParams, strParam)
                    End If
                    If strSearchQuery.IndexOf("INVOICE.INVOICE_NUMBER") > -1 Then
                        Dim strParam As String = "INVOICE.INVOICE_NUMBER"
                        Call fnGetReportParameter(strSearchQuery, dicReportParams, strParam)
                    End If
                    If strSearchQuery.IndexOf("INVOICE.CLC_OUTSTANDING") > -1 Then
                        Dim strParam As String = "INVOICE.CLC_OUTSTANDING"
                        Call fnGetReportParameter(strSearchQuery, dicReportParams, strParam)
                    End If
                    If strSearchQuery.IndexOf("INVOICE.INVOICE_DATE") > -1 Then
                        Dim strParam As String = "INVOICE.INVOICE_DATE"
                        Call fnGetReportParameter(strSearchQuery, dicReportParams, strParam)
                    End If
                    If strSearchQuery.IndexOf("PROJECT.CONTACT_ID") > -1 Then
                        Dim strParam As String = "PROJECT.CONTACT_ID"
                        Call fnGetReportParameter(strSearchQuery, dicReportParams, strParam)
                    End If

                    For Each strParameter As String In dicReportParams.Keys
                        Select Case strParameter
                            Case "PROJECT.PROJECT_NUMBER"
                                sql.AddParameter("@ProjectNo", SqlDbType.NChar, dicReportParams(strParameter))
                            Case "PROJECT.PROJECT_NAME"
                                sql.AddParameter("@ProjectName", SqlDbType.NChar, dicReportParams(strParameter))
                            Case "PROJECT.STATUS"
                                sql.AddParameter("@ProjectStatus", SqlDbType.NChar, dicReportParams(strParameter))
                            Case "PROJECT.PRINCIPLE_ID"
                                sql.AddParameter("@Principal", SqlDbType.NChar, dicReportParams(strParameter))
                            Case "PROJECT.PROJECT_LEADER_ID"
                                sql.AddParameter("@Leader", SqlDbType.NChar, dicReportParams(strParameter))
                            Case "INVOICE.INVOICE_NUMBER"
                                sql.AddParameter("@InvoieNumber", SqlDbType.NChar, dicReportParams(strParameter))
                            Case "INVOICE.CLC_OUTSTANDING"
                                sql.AddParameter("@Outstanding", SqlDbType.NChar, dicReportParams(strParameter))
                            Case "PROJECT.CONTACT_ID"
                                sql.AddParameter("@Client", SqlDbType.NChar, dicReportParams(strParameter))
                            Case "INVOICE.INVOICE_DATE"
                                sql.AddParameter("@Date1", SqlDbType.NChar, dicReportParams(strParameter))
                            Case "INVOICE.INVOICE_DATE2"
                                sql.AddParameter("@Date2", SqlDbType.NChar, dicReportParams(strParameter))
                        End Select
                    Next
                Case Else
                    'time and expenses
                    If strSearchQuery.IndexOf("PROJECT.PROJECT_NUMBER") > -1 Then
                        Dim strParam As String = "PROJECT.PROJECT_NUMBER"
                        Call fnGetReportParameter(strSearchQuery, dicReportParams, strParam)
                    End If
                    If strSearchQuery.IndexOf("PROJECT.PROJECT_NAME") > -1 Then
                        Dim strParam As String = "PROJECT.PROJECT_NAME"
                        Call fnGetReportParameter(strSearchQuery, dicReportParams, strParam)
                    End If
                    If strSearchQuery.IndexOf("USER_TABLE.CLC_USER_NAME") > -1 Then
                        Dim strParam As String = "USER_TABLE.CLC_USER_NAME"
                        Call fnGetReportParameter(strSearchQuery, dicReportParams, strParam)
                    End If
                    If strSearchQuery.IndexOf("TIME_EXPENSE.SLIP_DATE") > -1 Then
                        Dim strParam As String = "TIME_EXPENSE.SLIP_DATE"
                        Call fnGetReportParameter(strSearchQuery, dicReportParams, strParam)
                    End If
                    If strSearchQuery.IndexOf("TIME_EXPENSE.SLIP_TYPE_ID") > -1 Then
                        Dim strParam As String = "TIME_EXPENSE.SLIP_TYPE_ID"
                        Call fnGetReportParameter(strSearchQuery, dicReportParams, strParam)
                    End If

                    'reset original sp parameters
                    If dicReportParams.ContainsKey("PROJECT.PROJECT_NUMBER") Then
                        sSql = sSql.Replace("@ProjectNo", fnSqlStringLiteral(dicReportParams("PROJECT.PROJECT_NUMBER")))
                    Else
                        sSql = sSql.Replace("@ProjectNo", "'%%'")
                    End If
                    If dicReportParams.ContainsKey("PROJECT.PROJECT_NAME") Then
                        sSql = sSql.Replace("@ProjectName", fnSqlStringLiteral(dicReportParams("PROJECT.PROJECT_NAME")))
                    Else
                        sSql = sSql.Replace("@ProjectName", "'%%'")
                    End If
                    If dicReportParams.ContainsKey("USER_TABLE.CLC_USER_NAME") Then
                        sSql = sSql.Replace("@Employee", fnSqlStringLiteral(dicReportParams("USER_TABLE.CLC_USER_NAME")))
                    Else
                        sSql = sSql.Replace("@Employee", "'%%'")
                    End If
                    If dicReportParams.ContainsKey("TIME_EXPENSE.SLIP_DATE") Then
                        sSql = sSql.Replace("@Date1", fnSqlStringLiteral(dicReportParams("TIME_EXPENSE.SLIP_DATE")))
                    Else
                        sSql = sSql.Replace("@Date1", "'%%'")
                    End If
                    If dicReportParams.ContainsKey("TIME_EXPENSE.SLIP_DATE2") Then
                        sSql = sSql.Replace("@Date2", fnSqlStringLiteral(dicReportParams("TIME_EXPENSE.SLIP_DATE2")))
                    Else
                        sSql = sSql.Replace("@Date2", "'%%'")
                    End If
                    If dicReportParams.ContainsKey("TIME_EXPENSE.SLIP_TYPE_ID") Then
                        sSql = sSql.Replace("@Type", fnSqlStringLiteral(dicReportParams("TIME_EXPENSE.SLIP_TYPE_ID")))
                    Else
                        sSql = sSql.Replace("@Type", "'%%'")
                    End If
            End Select
        Catch ex As Exception
            Throw
        End Try


    End Sub

    Private Sub fnGetReportParameter(ByRef strSearchQuery As String, ByRef dicParams As Dictionary(Of String, String), ByRef strParam As String)
        Try
            Dim intOccurences As Integer
            Dim strParam1, strParam2, strCurParam As String

            'find how many times parameter has been used in query
            Call fnNoOfWhereClauseOccurences(strSearchQuery, strParam, intOccurences)

            strCurParam = strSearchQuery.Substring(strSearchQuery.IndexOf(strParam))

            If intOccurences = 1 Then
                strCurParam = strCurParam.Substring(0, IIf(strCurParam.IndexOf(" AND ") > 0, strCurParam.IndexOf(" AND ") + 1, strCurParam.Length))
                Call fnConstructParameters(strCurParam, dicParams, strParam)
            ElseIf intOccurences = 2 Then
                strParam1 = strCurParam.Substring(strCurParam.IndexOf(strParam), IIf(strCurParam.IndexOf(" AND ") > 0, strCurParam.IndexOf(" AND ") + 1, strCurParam.Length - 1))
                strParam2 = strCurParam.Substring(strCurParam.LastIndexOf(strParam))
                strParam2 = strParam2.Substring(0, IIf(strParam2.IndexOf(" AND ") > 0, strParam2.IndexOf(" AND ") + 1, strParam2.Length))
                Call fnConstructParameters(strParam1, dicParams, strParam)
                Call fnConstructParameters(strParam2, dicParams, strParam)

            End If
        Catch ex As Exception
        End Try

    End Sub

    Private Sub fnConstructParameters(ByRef strWhereClause As String, ByRef dicParams As Dictionary(Of String, String), ByRef strParam As String)
        If strWhereClause.IndexOf("%'") > 0 Then
            strWhereClause = strWhereClause.Substring(strWhereClause.IndexOf(strParam), strWhereClause.IndexOf("%'") - strWhereClause.IndexOf(strParam) + 1)
            strWhereClause = strWhereClause.Substring(strWhereClause.IndexOf("'%") + 1)
        ElseIf strWhereClause.IndexOf("N'") > 0 Then
            strWhereClause = strWhereClause.Substring(strWhereClause.IndexOf(strParam), IIf(CountCharacter(strWhereClause, "'"c) > 1, strWhereClause.LastIndexOf("'"), strWhereClause.Length) - strWhereClause.IndexOf(strParam))
            strWhereClause = IIf(CountCharacter(strWhereClause, "%"c) = 1, strWhereClause & "%", strWhereClause)
            strWhereClause = strWhereClause.Substring(strWhereClause.IndexOf("N'") + 2)
        ElseIf strWhereClause.IndexOf(">=") > 0 OrElse strWhereClause.IndexOf("<=") > 0 Then
            If strWhereClause.IndexOf("'") > -1 Then
                strWhereClause = strWhereClause.Substring(strWhereClause.IndexOf("'") + 1).Trim
                strWhereClause = strWhereClause.Substring(0, strWhereClause.IndexOf("'")).Trim
            Else
                strWhereClause = strWhereClause.Substring(strWhereClause.IndexOf("=") + 1).Trim
            End If
        ElseIf strWhereClause.IndexOf("=") > 0 Then
            strWhereClause = strWhereClause.Substring(strWhereClause.IndexOf("=") + 1).Trim
        End If

        If dicParams.ContainsKey(strParam) Then
            strParam = strParam & "2"
        End If

        dicParams.Add(strParam, strWhereClause)
    End Sub

    Private Sub fnNoOfWhereClauseOccurences(ByRef strSearchQuery As String, ByRef strParam As String, ByRef intOccurences As Integer)
        Dim index As Integer = 0

        Do
            index = strSearchQuery.IndexOf(strParam, index)
            If index <> -1 Then
                intOccurences = intOccurences + 1
                index = index + strParam.Length
            End If
        Loop While index <> -1
    End Sub

    'values are taken from filter SQL text, where quotes are already doubled
    Private Function fnSqlStringLiteral(ByVal value As String) As String
        If value Is Nothing Then value = ""
        Return "'" & value.Replace("''", "'").Replace("'", "''") & "'"
    End Function

    Public Function CountCharacter(ByVal value As String, ByVal ch As Char) As Integer
        Dim cnt As Integer = 0
        For Each c As Char In value
            If c = ch Then
                cnt += 1
            End If
        Next
        Return cnt
    End Function
End Class
