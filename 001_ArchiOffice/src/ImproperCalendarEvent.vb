Imports System.Web
''' <summary>
''' A plain property bag for an event: each property reads and writes its backing field with no
''' checks or conversion. start and end are kept as raw strings, so any parsing to dates is left to
''' whoever consumes them.
''' </summary>
Public Class ImproperCalendarEvent
    Private m_id As Integer
    Public Property id() As Integer
        Get
            Return m_id
        End Get
        Set(ByVal value As Integer)
            m_id = value
        End Set
    End Property
    ''' <summary>
    ''' Held as an Integer, whereas EventDAO filters on the ol_client_id session value passed as
    ''' text.
    ''' </summary>
    Private m_ol_client_id As Integer
    Public Property ol_client_id() As Integer
        Get
            Return m_ol_client_id
        End Get
        Set(ByVal value As Integer)
            m_ol_client_id = value
        End Set
    End Property
    Private m_title As String
    Public Property title() As String
        Get
            Return m_title
        End Get
        Set(ByVal value As String)
            m_title = value
        End Set
    End Property
    Private m_description As String
    Public Property description() As String
        Get
            Return m_description
        End Get
        Set(ByVal value As String)
            m_description = value
        End Set
    End Property

    ''' <summary>
    ''' No date parsing happens here; an unreadable value is only detected by the code that later
    ''' converts it.
    ''' </summary>
    Private m_start As String
    Public Property start() As String
        Get
            Return m_start
        End Get
        Set(ByVal value As String)
            m_start = value
        End Set
    End Property
    Private m_end As String
    Public Property [end]() As String
        Get
            Return m_end
        End Get
        Set(ByVal value As String)
            m_end = value
        End Set
    End Property
    Private m_project_id As String
    Public Property project_id() As String
        Get
            Return m_project_id
        End Get
        Set(ByVal value As String)
            m_project_id = value
        End Set
    End Property

    Private m_project_no As String
    Public Property project_No() As String
        Get
            Return m_project_no
        End Get
        Set(ByVal value As String)
            m_project_no = value
        End Set
    End Property

    ''' <summary>
    ''' EventDAO splits project names written as "number|name". This property stores whatever text
    ''' it is given, in any format.
    ''' </summary>
    Private m_project_Name As String
    Public Property project_Name() As String
        Get
            Return m_project_Name
        End Get
        Set(ByVal value As String)
            m_project_Name = value
        End Set
    End Property
    Private m_event_type As String
    Public Property event_type() As String
        Get
            Return m_event_type
        End Get
        Set(ByVal value As String)
            m_event_type = value
        End Set
    End Property

    Private m_event_type_id As String
    Public Property event_type_id() As String
        Get
            Return m_event_type_id
        End Get
        Set(ByVal value As String)
            m_event_type_id = value
        End Set
    End Property

    ''' <summary>
    ''' EventDAO treats "on" (and "1" when moving an event) as all-day in its update methods, and
    ''' expects numeric text when inserting.
    ''' </summary>
    Private m_chk_type As String
    Public Property alldayflag_chktype() As String
        Get
            Return m_chk_type
        End Get
        Set(ByVal value As String)
            m_chk_type = value
        End Set
    End Property

    ''' <summary>
    ''' Left at 0 unless set.
    ''' </summary>
    Private m_Duration As Double
    Public Property Duration() As Double
        Get
            Return m_Duration
        End Get
        Set(ByVal value As Double)
            m_Duration = value
        End Set
    End Property

    Private m_user_id As String

    Public Property user_id() As String
        Get
            Return m_user_id
        End Get
        Set(ByVal value As String)
            m_user_id = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as a string, unlike the 0 that EventDAO.addEvent always writes for new events.
    ''' </summary>
    Private m_flag_repeating_event As String

    Public Property flag_repeating_event() As String
        Get
            Return m_flag_repeating_event
        End Get
        Set(ByVal value As String)
            m_flag_repeating_event = value
        End Set
    End Property
End Class
