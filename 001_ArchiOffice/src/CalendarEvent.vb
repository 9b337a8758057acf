''' <summary>
''' Holds one calendar event as a plain set of read/write properties, each backed by its own private
''' field with no validation or conversion. Nothing in the class ties start, [end] and Duration
''' together or keeps the project fields consistent with one another, so callers must fill and read
''' it as a whole.
''' </summary>
Public Class CalendarEvent
    Public Property id() As Integer
        Get
            Return m_id
        End Get
        Set(value As Integer)
            m_id = value
        End Set
    End Property
    Private m_id As Integer

    Public Property ol_client_id() As Integer
        Get
            Return m_ol_client_id
        End Get
        Set(Value As Integer)
            m_ol_client_id = Value
        End Set
    End Property
    Private m_ol_client_id As Integer
    Public Property title() As String
        Get
            Return m_title
        End Get
        Set(Value As String)
            m_title = Value
        End Set
    End Property
    Private m_title As String

    Public Property description() As String
        Get
            Return m_description
        End Get
        Set(Value As String)
            m_description = Value
        End Set
    End Property
    Private m_description As String

    ''' <summary>
    ''' Date is a value type, so an event whose start was never set reads as Date.MinValue rather
    ''' than Nothing.
    ''' </summary>
    Public Property start() As Date
        Get
            Return m_start
        End Get
        Set(Value As Date)
            m_start = Value
        End Set
    End Property
    Private m_start As Date

    ''' <summary>
    ''' Brackets let the keyword End serve as the property name; the value is stored independently
    ''' of start and Duration.
    ''' </summary>
    Public Property [end]() As Date
        Get
            Return m_end
        End Get
        Set(value As Date)
            m_end = value
        End Set
    End Property
    Private m_end As Date
    ''' <summary>
    ''' Project identity is carried as strings here, unlike rfi_id which is a Guid; this class does
    ''' no parsing or conversion between the two forms.
    ''' </summary>
    Public Property project_id() As String
        Get
            Return m_project_id
        End Get
        Set(Value As String)
            m_project_id = Value
        End Set
    End Property
    Private m_project_id As String
    Public Property project_No() As String
        Get
            Return m_project_no
        End Get
        Set(Value As String)
            m_project_no = Value
        End Set
    End Property
    Private m_project_no As String
    Public Property project_Name() As String
        Get
            Return m_project_Name
        End Get
        Set(Value As String)
            m_project_Name = Value
        End Set
    End Property
    Private m_project_Name As String

    Public Property event_type_id() As String
        Get
            Return m_event_type_id
        End Get
        Set(value As String)
            m_event_type_id = value
        End Set
    End Property
    Private m_event_type_id As String
    Public Property event_type() As String
        Get
            Return m_event_type
        End Get
        Set(value As String)
            m_event_type = value
        End Set
    End Property
    Private m_event_type As String

    ''' <summary>
    ''' The property name differs from its backing field m_chk_type, and the flag is stored as a
    ''' string rather than a Boolean.
    ''' </summary>
    Public Property alldayflag_chktype() As String
        Get
            Return m_chk_type
        End Get
        Set(value As String)
            m_chk_type = value
        End Set
    End Property
    Private m_chk_type As String

    ''' <summary>
    ''' Duration is kept separately from start and [end]; setting either date does not recompute it,
    ''' so callers must keep them in agreement.
    ''' </summary>
    Public Property Duration() As Double
        Get
            Return m_Duration
        End Get
        Set(value As Double)
            m_Duration = value
        End Set
    End Property
    Private m_Duration As Double
    Public Property user_id() As String
        Get
            Return m_user_id

        End Get
        Set(value As String)
            m_user_id = value
        End Set
    End Property
    Private m_user_id As String
    ''' <summary>
    ''' The repeating-event flag is a free-form string, and no set of allowed values is enforced
    ''' here.
    ''' </summary>
    Public Property flag_repeating_event() As String
        Get
            Return m_flag_repeating_event
        End Get
        Set(value As String)
            m_flag_repeating_event = value
        End Set
    End Property
    Private m_flag_repeating_event As String
    ''' <summary>
    ''' Unlike the other id properties this is a value type, so it never holds Nothing.
    ''' </summary>
    Public Property rfi_id() As Guid
        Get
            Return m_rfi_id
        End Get
        Set(value As Guid)
            m_rfi_id = value
        End Set
    End Property
    Private m_rfi_id As Guid
    Public Property created_by_id() As String
        Get
            Return m_created_by_id
        End Get
        Set(value As String)
            m_created_by_id = value
        End Set
    End Property
    Private m_created_by_id As String

    ''' <summary>
    ''' All attendees are held together in one string, and any splitting into individual entries is
    ''' left to the caller.
    ''' </summary>
    Public Property event_attendees() As String
        Get
            Return m_event_attendees
        End Get
        Set(Value As String)
            m_event_attendees = Value
        End Set
    End Property
    Private m_event_attendees As String
End Class
