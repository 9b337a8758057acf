' Parses US-style month/day/year date strings for an HTTP handler class that uses session state,
' next to fields holding handler state such as filter flags, SQL text and a shared SqlConnection.
' ConvertToUSDateFormat asks GetDateFormatterArray for candidate patterns chosen by the string's
' content, then parses strictly against them. GetDateFormatter chooses a single pattern by the
' same tests.
Option Strict Off
Imports ArchiOffice
Imports System.Web.Services
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Globalization
Imports System.Data.SqlClient

Partial Public Class AOAjax
    Implements System.Web.IHttpHandler, System.Web.SessionState.IRequiresSessionState

#Region " Class Members and functions "




    Dim m_ProjectControl As Boolean = False
    Dim m_FiltersON As Boolean = False
    Dim m_ProjectStatus As Boolean = False
    Dim m_MatchbyName As Boolean = False
    Dim m_InputDataString As String = String.Empty
    Dim m_sql As String = String.Empty
    Dim m_CurrentEmployeeID As String = String.Empty
    Dim m_ProjectFilterList As String = String.Empty
    Dim m_currentUserLoggedIn As String = String.Empty

    Dim m_cn As New SqlConnection
    Dim m_DV As DataView
    Dim m_DV1 As DataView
    Dim m_dt As DataTable
    Dim SnName As String = String.Empty
    Dim m_MaxRecords As Integer


    ''' <summary>
    ''' The arrays pair one- and two-digit month and day patterns, so inputs like 3/7/2024 and
    ''' 03/07/2024 both find a match.
    ''' </summary>
    Dim formatterWithTimeMeridianArray() As String = {"MM/dd/yyyy h:mm:ss tt", "M/dd/yyyy h:mm:ss tt", "M/d/yyyy h:mm:ss tt", "MM/d/yyyy h:mm:ss tt"}
    Dim formatterWithDateOnlyArray() As String = {"MM/dd/yyyy", "MM/d/yyyy", "M/d/yyyy", "M/dd/yyyy"}

    Dim formatterWithDateOnly As String = "MM/dd/yyyy"

    Private Function GetDateFormatter(ByVal pDateString As String) As String

        ' The AM/PM checks are case-sensitive, so lowercase "am" or "pm" falls through to the
        ' colon test.
        If pDateString.Contains("AM") = True Or pDateString.Contains("PM") = True Then
            Return Me.formatterWithTimeMeridian
        Else
            If pDateString.Contains(":") = True Then
                Return "MM/dd/yyyy H:mm:ss"
            Else
                Return Me.formatterWithDateOnly
            End If
        End If
    End Function

    Private Function GetDateFormatterArray(ByVal pDateString As String) As String()
        If pDateString.Contains("AM") = True Or pDateString.Contains("PM") = True Then
            Return Me.formatterWithTimeMeridianArray
        Else
            If pDateString.Contains(":") = True Then
                ' A time without a meridian is read as 24-hour, so "3/7/2024 14:05:00" matches
                ' "M/d/yyyy H:mm:ss".
                Return New String() {"MM/dd/yyyy H:mm:ss", "M/dd/yyyy H:mm:ss", "M/d/yyyy H:mm:ss", "MM/d/yyyy H:mm:ss"}
            Else
                Return Me.formatterWithDateOnlyArray
            End If
        End If
    End Function

    Private Function ConvertToUSDateFormat(ByVal pDateString As String) As Date
        ' ParseExact throws FormatException when no pattern fits. The en-US culture fixes the
        ' AM/PM designators whatever the server culture is.
        Return Date.ParseExact(pDateString, Me.GetDateFormatterArray(pDateString), New System.Globalization.CultureInfo("en-US"), System.Globalization.DateTimeStyles.None)
    End Function


#End Region

End Class

