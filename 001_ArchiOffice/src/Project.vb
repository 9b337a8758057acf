Imports System.Web
Imports System.Web.HttpContext
''' <summary>
''' Project mirrors one row of the project table. Each column has a backing field and a plain
''' property. Insert_project and Update_project push the properties that are set into that table
''' through a SqlDataAdapter on Session("cnGlobal"). The Shared functions read, total, copy, search
''' and remove projects without needing an instance. Most Shared members take their connection, user
''' and ol_client_id from HttpContext.Current.Session (cnGlobal, gs_user_id, gs_ol_client), so they
''' only work inside a web request whose session holds those keys.
''' </summary>
Public Class Project
    ''' <summary>
    ''' String fields like this one count as unset while they are Nothing, and Insert_project and
    ''' Update_project skip them then. Any other value is written as it stands, a zero-length one
    ''' included. So on update, leaving a string Nothing keeps the stored column unchanged.
    ''' </summary>
    Private _project_name As String
    ''' <summary>
    ''' Guid fields count as unset while they equal Guid.Empty, and both save methods skip them
    ''' then. The exceptions are project_leader_id, originator_id and principle_id: Update_project
    ''' sets those columns to NULL when they are empty and the call passes isRequestFromProject.
    ''' </summary>
    Private _project_leader_id As Guid
    Private _contact_id As Guid
    Private _status As String
    Private _project_number As String
    Private _project_id As Guid
    ''' <summary>
    ''' Nullable(Of Short) and Nullable(Of Double) fields are written only when HasValue is true.
    ''' Neither save method can therefore put NULL into these columns, and on update an empty one
    ''' leaves the stored value in place.
    ''' </summary>
    Private _ol_client_id As Nullable(Of Short)
    Private _color As String
    ''' <summary>
    ''' Date fields count as unset while they hold Date's default value, which is what a new Project
    ''' starts with. Insert_project and Update_project compare against Nothing for that reason.
    ''' gp_AddNewProject sets both create_date and modify_date before inserting.
    ''' </summary>
    Private _create_date As Date
    ''' <summary>
    ''' Insert_project writes this when it is set. Update_project never reads it and stamps the
    ''' column with the current time on every save.
    ''' </summary>
    Private _modify_date As Date
    ''' <summary>
    ''' lp_OpenNewProject reads ISNULL(flag_internal,0) of a newly made project. When it is 1, the
    ''' preferences counter is not advanced, even if the project took the counter's current number.
    ''' </summary>
    Private _flag_internal As Nullable(Of Short)
    Private _originator_id As Guid
    Private _principle_id As Guid
    Private _flag_published As Nullable(Of Short)
    ''' <summary>
    ''' lp_OpenNewProject checks ISNULL(flag_rfp,0) of a newly made project. Any non-zero value
    ''' makes it read and advance preferences.rfp_number instead of preferences.project_number.
    ''' </summary>
    Private _flag_rfp As Nullable(Of Short)
    Private _flag_selected_project As Nullable(Of Short)
    ''' <summary>
    ''' gf_IsProjectSlipsRequiredApproval reads this column with ISNULL(…,0). It treats 0 or NULL as
    ''' False and any other stored value as True.
    ''' </summary>
    Private _flag_slip_approval As Nullable(Of Short)
    Private _sequence_nr As Nullable(Of Short)
    Private _clc_category As String
    Private _flag_billable As Nullable(Of Short)
    Private _created_by_id As Guid
    Private _modified_by_id As Guid
    Private _project_type_id As Guid
    ''' <summary>
    ''' gf_ProjectQuickSearch matches the stored columns clc_contact_name, clc_project_leader_name
    ''' and clc_project_type_name by prefix. It reads what is stored and does not recompute these
    ''' names from contact_id, project_leader_id or project_type_id.
    ''' </summary>
    Private _clc_contact_name As String
    Private _clc_project_leader_name As String
    Private _clc_project_type_name As String
    Private _clc_project_principle_name As String
    ''' <summary>
    ''' gf_DuplicateProject gives a copy the fixed text 'Edit Project Name' here, as it does for
    ''' project_name. Its copied documents store number:name built from the copy's project_number
    ''' and project_name.
    ''' </summary>
    Private _clc_project_name_full As String
    ''' <summary>
    ''' gf_getUserProjects puts ISNULL(flag_use_tasks_for_time,0) into the middle of each row's
    ''' value string. A project without the flag therefore appears there as 0.
    ''' </summary>
    Private _flag_use_tasks_for_time As Nullable(Of Short)
    Private _flag_inherit_job_code_phases As Nullable(Of Short)
    ''' <summary>
    ''' Unlike the other flag fields, this one is a String. The Nothing rule for strings applies to
    ''' it, not the HasValue rule.
    ''' </summary>
    Private _flag_set_budget_by_percent As String
    Private _user_total_budget_fees As Nullable(Of Double)
    Private _flag_set_rate As Nullable(Of Short)
    ''' <summary>
    ''' gf_DuplicateProject copies this column with every occurrence of the source project number
    ''' replaced by the new number.
    ''' </summary>
    Private _folder As String
    Private _clc_slip_status_icon As String
    Private _flag_slips_unbilled As Nullable(Of Short)
    Private _flag_slips_unapproved As Nullable(Of Short)
    Private _flag_slips_onhold As Nullable(Of Short)
    Private _clc_inv_mthd As String
    Private _flag_slips_incomplete As Nullable(Of Short)
    Private _quickview_type As String
    Private _quickview_services As String
    Private _department As String
    ''' <summary>
    ''' gf_getUserProjects appends this value, or an empty string when it is NULL, as the last part
    ''' of each row's value. gf_ProjectQuickSearch also matches it by prefix.
    ''' </summary>
    Private _project_type_display As String
    Private _clc_code_t_act_fees As Nullable(Of Double)
    Private _clc_code_t_act_hrs As Nullable(Of Double)
    Private _clc_code_t_act_fees_add As Nullable(Of Double)
    Private _clc_code_t_act_hrs_add As Nullable(Of Double)
    Private _clc_code_t_act_prcntg As Nullable(Of Double)
    Private _clc_code_t_act_prcntg_add As Nullable(Of Double)
    Private _clc_code_t_act_rate As Nullable(Of Double)
    Private _clc_code_tot_act_rate_add As Nullable(Of Double)
    Private _clc_code_t_bgt_fees_fix As Nullable(Of Double)
    Private _clc_code_t_bdgt_hrs As Nullable(Of Double)
    Private _clc_code_t_bdgt_fees_fix_add As Nullable(Of Double)
    Private _clc_code_t_bdgt_hrs_add As Nullable(Of Double)
    Private _clc_code_t_bgt_rate As Nullable(Of Double)
    Private _clc_code_t_bdgt_rate_add As Nullable(Of Double)
    Private _clc_code_t_inv_fees As Nullable(Of Double)
    Private _clc_code_t_inv_hrs As Nullable(Of Double)
    Private _clc_code_t_inv_fees_add As Nullable(Of Double)
    Private _clc_code_t_inv_hrs_add As Nullable(Of Double)
    Private _clc_code_t_inv_prcnt As Nullable(Of Double)
    Private _clc_code_t_inv_prcnt_add As Nullable(Of Double)
    Private _clc_code_t_inv_remng As Nullable(Of Double)
    Private _clc_code_t_inv_remng_add As Nullable(Of Double)
    Private _clc_flag_draft_invoice_exists As Nullable(Of Short)
    Private _clc_inv_t_bill_fees As Nullable(Of Double)
    Private _clc_inv_t_bill_prcnt As Nullable(Of Double)
    Private _clc_phase_t_act_fees As Nullable(Of Double)
    Private _clc_phase_t_act_hrs As Nullable(Of Double)
    Private _clc_phase_t_act_prcnt As Nullable(Of Double)
    Private _clc_phase_t_act_rate As Nullable(Of Double)
    Private _clc_t_prcnt_phase_compl As Nullable(Of Double)
    Private _clc_phase_t_bgt_fees_fix As Nullable(Of Double)
    Private _clc_phase_t_bgt_fees_hrly As Nullable(Of Double)
    Private _clc_phase_t_bgt_fees_t As Nullable(Of Double)
    Private _clc_phase_t_bgt_hrs As Nullable(Of Double)
    Private _clc_phase_t_bgt_prcnt As Nullable(Of Double)
    Private _clc_phase_t_bdgt_rate As Nullable(Of Double)
    Private _clc_phase_t_inv_fees_fix As Nullable(Of Double)
    Private _clc_phase_t_inv_fees_hrly As Nullable(Of Double)
    Private _clc_phase_t_inv_fees_remng As Nullable(Of Double)
    Private _clc_phase_t_inv_fees_remng_fix As Nullable(Of Double)
    Private _clc_phase_t_inv_fees_t As Nullable(Of Double)
    Private _clc_phase_t_inv_prcnt As Nullable(Of Double)
    ''' <summary>
    ''' gf_DuplicateProject sets this to 0 on a copy. gf_GetClientProjects returns a column of the
    ''' same name that it computes from transactions rather than reading this stored one.
    ''' </summary>
    Private _clc_project_retainer_balance As Nullable(Of Double)
    Private _clc_t_cost As Nullable(Of Double)
    Private _clc_t_invoiced As Nullable(Of Double)
    Private _clc_t_net As Nullable(Of Double)
    Private _clc_t_profit_accrued As Nullable(Of Double)
    Private _clc_t_profit_cash As Nullable(Of Double)
    Private _clc_t_profitability As Nullable(Of Double)
    Private _clc_last_inv_amnt As Nullable(Of Double)
    ''' <summary>
    ''' A Date like create_date, skipped by both save methods while it holds Date's default value.
    ''' </summary>
    Private _clc_last_inv_date As Date
    Private _clc_t_paid As Nullable(Of Double)
    ''' <summary>
    ''' gf_GetClientProjects returns a column of the same name computed from finalized invoices and
    ''' transactions. This stored field is not what that query reads.
    ''' </summary>
    Private _clc_t_project_balance As Nullable(Of Double)
    Private _clc_phase_t_act_fees_cap As Nullable(Of Double)
    Private _clc_phase_t_act_hrs_cap As Nullable(Of Double)
    Private _clc_phase_t_act_prcnt_cap As Nullable(Of Double)
    Private _clc_phase_t_act_rate_cap As Nullable(Of Double)
    Private _qb_job_name As String
    Private _project_folder_path As String
    Private _clc_phase_t_bdgt_prcnt_fix As Nullable(Of Double)
    Private _clc_t_credit As Nullable(Of Double)
    Private _clc_phase_t_act_prcnt_t As Nullable(Of Double)
    Private _clc_phase_t_act_hrs_t As Nullable(Of Double)
    Private _clc_phase_t_act_rate_t As Nullable(Of Double)
    Private _clc_phase_t_act_fees_t As Nullable(Of Double)
    Private _clc_phase_t_exps As Nullable(Of Double)
    ''' <summary>
    ''' gf_DuplicateProject writes NULL into this column on the copy. It does the same for the
    ''' qblinkid of copied members, contacts, phases and job codes.
    ''' </summary>
    Private _qblinkid As String
    Private _clc_phase_t_inv_prcnt_fix As Nullable(Of Double)
    Private _invoice_output As Nullable(Of Short)
    Private _flag_use_estimated_progress As Nullable(Of Short)
    Private _invoiceCollecton As List(Of Invoice)
    'Database: newAO
    'Table: project

#Region "Properties"
    ''' <summary>
    ''' Insert_project and Update_project write this only when it is not Nothing.
    ''' gf_DuplicateProject replaces it with a placeholder on copies.
    ''' </summary>
    Public Property project_name() As String
        Get
            Return _project_name
        End Get
        Set(ByVal Value As String)
            _project_name = Value
        End Set
    End Property

    ''' <summary>
    ''' An empty Guid leaves the column alone in Update_project unless isRequestFromProject is True;
    ''' in that case the column is set to NULL.
    ''' </summary>
    Public Property project_leader_id() As Guid
        Get
            Return _project_leader_id
        End Get
        Set(ByVal Value As Guid)
            _project_leader_id = Value
        End Set
    End Property

    Public Property contact_id() As Guid
        Get
            Return _contact_id
        End Get
        Set(ByVal Value As Guid)
            _contact_id = Value
        End Set
    End Property

    ''' <summary>
    ''' gp_AddNewProject sets "Active". gf_GetClientProjects hides 'Template' projects, and
    ''' gf_getUserProjects hides a fixed list of statuses, 'Open' among them.
    ''' </summary>
    Public Property status() As String
        Get
            Return _status
        End Get
        Set(ByVal Value As String)
            _status = Value
        End Set
    End Property

    ''' <summary>
    ''' lp_OpenNewProject compares this number with the preferences counter. When they match, it
    ''' derives the counter's next value from it.
    ''' </summary>
    Public Property project_number() As String
        Get
            Return _project_number
        End Get
        Set(ByVal Value As String)
            _project_number = Value
        End Set
    End Property

    ''' <summary>
    ''' Insert_project gets its key only from here, so the caller must set it. Update_project also
    ''' writes it back when set, so a value different from the p_id passed there changes the row's
    ''' key.
    ''' </summary>
    Public Property project_id() As Guid
        Get
            Return _project_id
        End Get
        Set(ByVal Value As Guid)
            _project_id = Value
        End Set
    End Property

    Public Property ol_client_id() As Nullable(Of Short)
        Get
            Return _ol_client_id
        End Get
        Set(ByVal Value As Nullable(Of Short))
            _ol_client_id = Value
        End Set
    End Property

    Public Property color() As String
        Get
            Return _color
        End Get
        Set(ByVal Value As String)
            _color = Value
        End Set
    End Property

    Public Property create_date() As Date
        Get
            Return _create_date
        End Get
        Set(ByVal Value As Date)
            _create_date = Value
        End Set
    End Property

    ''' <summary>
    ''' Whatever is assigned here, Update_project overwrites the column with Date.Now.
    ''' </summary>
    Public Property modify_date() As Date
        Get
            Return _modify_date
        End Get
        Set(ByVal Value As Date)
            _modify_date = Value
        End Set
    End Property

    Public Property flag_internal() As Nullable(Of Short)
        Get
            Return _flag_internal
        End Get
        Set(ByVal Value As Nullable(Of Short))
            _flag_internal = Value
        End Set
    End Property

    Public Property originator_id() As Guid
        Get
            Return _originator_id
        End Get
        Set(ByVal Value As Guid)
            _originator_id = Value
        End Set
    End Property

    Public Property principle_id() As Guid
        Get
            Return _principle_id
        End Get
        Set(ByVal Value As Guid)
            _principle_id = Value
        End Set
    End Property

    Public Property flag_published() As Nullable(Of Short)
        Get
            Return _flag_published
        End Get
        Set(ByVal Value As Nullable(Of Short))
            _flag_published = Value
        End Set
    End Property

    Public Property flag_rfp() As Nullable(Of Short)
        Get
            Return _flag_rfp
        End Get
        Set(ByVal Value As Nullable(Of Short))
            _flag_rfp = Value
        End Set
    End Property

    Public Property flag_selected_project() As Nullable(Of Short)
        Get
            Return _flag_selected_project
        End Get
        Set(ByVal Value As Nullable(Of Short))
            _flag_selected_project = Value
        End Set
    End Property

    Public Property flag_slip_approval() As Nullable(Of Short)
        Get
            Return _flag_slip_approval
        End Get
        Set(ByVal Value As Nullable(Of Short))
            _flag_slip_approval = Value
        End Set
    End Property

    Public Property sequence_nr() As Nullable(Of Short)
        Get
            Return _sequence_nr
        End Get
        Set(ByVal Value As Nullable(Of Short))
            _sequence_nr = Value
        End Set
    End Property

    Public Property clc_category() As String
        Get
            Return _clc_category
        End Get
        Set(ByVal Value As String)
            _clc_category = Value
        End Set
    End Property

    Public Property flag_billable() As Nullable(Of Short)
        Get
            Return _flag_billable
        End Get
        Set(ByVal Value As Nullable(Of Short))
            _flag_billable = Value
        End Set
    End Property

    Public Property created_by_id() As Guid
        Get
            Return _created_by_id
        End Get
        Set(ByVal Value As Guid)
            _created_by_id = Value
        End Set
    End Property

    Public Property modified_by_id() As Guid
        Get
            Return _modified_by_id
        End Get
        Set(ByVal Value As Guid)
            _modified_by_id = Value
        End Set
    End Property

    Public Property project_type_id() As Guid
        Get
            Return _project_type_id
        End Get
        Set(ByVal Value As Guid)
            _project_type_id = Value
        End Set
    End Property

    Public Property clc_contact_name() As String
        Get
            Return _clc_contact_name
        End Get
        Set(ByVal Value As String)
            _clc_contact_name = Value
        End Set
    End Property

    Public Property clc_project_leader_name() As String
        Get
            Return _clc_project_leader_name
        End Get
        Set(ByVal Value As String)
            _clc_project_leader_name = Value
        End Set
    End Property

    Public Property clc_project_type_name() As String
        Get
            Return _clc_project_type_name
        End Get
        Set(ByVal Value As String)
            _clc_project_type_name = Value
        End Set
    End Property

    Public Property clc_project_principle_name() As String
        Get
            Return _clc_project_principle_name
        End Get
        Set(ByVal Value As String)
            _clc_project_principle_name = Value
        End Set
    End Property

    Public Property clc_project_name_full() As String
        Get
            Return _clc_project_name_full
        End Get
        Set(ByVal Value As String)
            _clc_project_name_full = Value
        End Set
    End Property

    Public Property flag_use_tasks_for_time() As Nullable(Of Short)
        Get
            Return _flag_use_tasks_for_time
        End Get
        Set(ByVal Value As Nullable(Of Short))
            _flag_use_tasks_for_time = Value
        End Set
    End Property

    Public Property flag_inherit_job_code_phases() As Nullable(Of Short)
        Get
            Return _flag_inherit_job_code_phases
        End Get
        Set(ByVal Value As Nullable(Of Short))
            _flag_inherit_job_code_phases = Value
        End Set
    End Property

    Public Property flag_set_budget_by_percent() As String
        Get
            Return _flag_set_budget_by_percent
        End Get
        Set(ByVal Value As String)
            _flag_set_budget_by_percent = Value
        End Set
    End Property

    Public Property user_total_budget_fees() As Nullable(Of Double)
        Get
            Return _user_total_budget_fees
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _user_total_budget_fees = Value
        End Set
    End Property

    Public Property flag_set_rate() As Nullable(Of Short)
        Get
            Return _flag_set_rate
        End Get
        Set(ByVal Value As Nullable(Of Short))
            _flag_set_rate = Value
        End Set
    End Property

    Public Property folder() As String
        Get
            Return _folder
        End Get
        Set(ByVal Value As String)
            _folder = Value
        End Set
    End Property

    Public Property clc_slip_status_icon() As String
        Get
            Return _clc_slip_status_icon
        End Get
        Set(ByVal Value As String)
            _clc_slip_status_icon = Value
        End Set
    End Property

    Public Property flag_slips_unbilled() As Nullable(Of Short)
        Get
            Return _flag_slips_unbilled
        End Get
        Set(ByVal Value As Nullable(Of Short))
            _flag_slips_unbilled = Value
        End Set
    End Property

    Public Property flag_slips_unapproved() As Nullable(Of Short)
        Get
            Return _flag_slips_unapproved
        End Get
        Set(ByVal Value As Nullable(Of Short))
            _flag_slips_unapproved = Value
        End Set
    End Property

    Public Property flag_slips_onhold() As Nullable(Of Short)
        Get
            Return _flag_slips_onhold
        End Get
        Set(ByVal Value As Nullable(Of Short))
            _flag_slips_onhold = Value
        End Set
    End Property

    Public Property clc_inv_mthd() As String
        Get
            Return _clc_inv_mthd
        End Get
        Set(ByVal Value As String)
            _clc_inv_mthd = Value
        End Set
    End Property

    Public Property flag_slips_incomplete() As Nullable(Of Short)
        Get
            Return _flag_slips_incomplete
        End Get
        Set(ByVal Value As Nullable(Of Short))
            _flag_slips_incomplete = Value
        End Set
    End Property

    Public Property quickview_type() As String
        Get
            Return _quickview_type
        End Get
        Set(ByVal Value As String)
            _quickview_type = Value
        End Set
    End Property

    Public Property quickview_services() As String
        Get
            Return _quickview_services
        End Get
        Set(ByVal Value As String)
            _quickview_services = Value
        End Set
    End Property

    Public Property department() As String
        Get
            Return _department
        End Get
        Set(ByVal Value As String)
            _department = Value
        End Set
    End Property

    Public Property project_type_display() As String
        Get
            Return _project_type_display
        End Get
        Set(ByVal Value As String)
            _project_type_display = Value
        End Set
    End Property

    Public Property clc_code_t_act_fees() As Nullable(Of Double)
        Get
            Return _clc_code_t_act_fees
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_code_t_act_fees = Value
        End Set
    End Property

    Public Property clc_code_t_act_hrs() As Nullable(Of Double)
        Get
            Return _clc_code_t_act_hrs
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_code_t_act_hrs = Value
        End Set
    End Property

    Public Property clc_code_t_act_fees_add() As Nullable(Of Double)
        Get
            Return _clc_code_t_act_fees_add
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_code_t_act_fees_add = Value
        End Set
    End Property

    Public Property clc_code_t_act_hrs_add() As Nullable(Of Double)
        Get
            Return _clc_code_t_act_hrs_add
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_code_t_act_hrs_add = Value
        End Set
    End Property

    Public Property clc_code_t_act_prcntg() As Nullable(Of Double)
        Get
            Return _clc_code_t_act_prcntg
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_code_t_act_prcntg = Value
        End Set
    End Property

    Public Property clc_code_t_act_prcntg_add() As Nullable(Of Double)
        Get
            Return _clc_code_t_act_prcntg_add
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_code_t_act_prcntg_add = Value
        End Set
    End Property

    Public Property clc_code_t_act_rate() As Nullable(Of Double)
        Get
            Return _clc_code_t_act_rate
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_code_t_act_rate = Value
        End Set
    End Property

    Public Property clc_code_tot_act_rate_add() As Nullable(Of Double)
        Get
            Return _clc_code_tot_act_rate_add
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_code_tot_act_rate_add = Value
        End Set
    End Property

    Public Property clc_code_t_bgt_fees_fix() As Nullable(Of Double)
        Get
            Return _clc_code_t_bgt_fees_fix
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_code_t_bgt_fees_fix = Value
        End Set
    End Property

    Public Property clc_code_t_bdgt_hrs() As Nullable(Of Double)
        Get
            Return _clc_code_t_bdgt_hrs
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_code_t_bdgt_hrs = Value
        End Set
    End Property

    Public Property clc_code_t_bdgt_fees_fix_add() As Nullable(Of Double)
        Get
            Return _clc_code_t_bdgt_fees_fix_add
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_code_t_bdgt_fees_fix_add = Value
        End Set
    End Property

    Public Property clc_code_t_bdgt_hrs_add() As Nullable(Of Double)
        Get
            Return _clc_code_t_bdgt_hrs_add
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_code_t_bdgt_hrs_add = Value
        End Set
    End Property

    Public Property clc_code_t_bgt_rate() As Nullable(Of Double)
        Get
            Return _clc_code_t_bgt_rate
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_code_t_bgt_rate = Value
        End Set
    End Property

    Public Property clc_code_t_bdgt_rate_add() As Nullable(Of Double)
        Get
            Return _clc_code_t_bdgt_rate_add
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_code_t_bdgt_rate_add = Value
        End Set
    End Property

    Public Property clc_code_t_inv_fees() As Nullable(Of Double)
        Get
            Return _clc_code_t_inv_fees
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_code_t_inv_fees = Value
        End Set
    End Property

    Public Property clc_code_t_inv_hrs() As Nullable(Of Double)
        Get
            Return _clc_code_t_inv_hrs
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_code_t_inv_hrs = Value
        End Set
    End Property

    Public Property clc_code_t_inv_fees_add() As Nullable(Of Double)
        Get
            Return _clc_code_t_inv_fees_add
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_code_t_inv_fees_add = Value
        End Set
    End Property

    Public Property clc_code_t_inv_hrs_add() As Nullable(Of Double)
        Get
            Return _clc_code_t_inv_hrs_add
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_code_t_inv_hrs_add = Value
        End Set
    End Property

    Public Property clc_code_t_inv_prcnt() As Nullable(Of Double)
        Get
            Return _clc_code_t_inv_prcnt
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_code_t_inv_prcnt = Value
        End Set
    End Property

    Public Property clc_code_t_inv_prcnt_add() As Nullable(Of Double)
        Get
            Return _clc_code_t_inv_prcnt_add
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_code_t_inv_prcnt_add = Value
        End Set
    End Property

    Public Property clc_code_t_inv_remng() As Nullable(Of Double)
        Get
            Return _clc_code_t_inv_remng
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_code_t_inv_remng = Value
        End Set
    End Property

    Public Property clc_code_t_inv_remng_add() As Nullable(Of Double)
        Get
            Return _clc_code_t_inv_remng_add
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_code_t_inv_remng_add = Value
        End Set
    End Property

    Public Property clc_flag_draft_invoice_exists() As Nullable(Of Short)
        Get
            Return _clc_flag_draft_invoice_exists
        End Get
        Set(ByVal Value As Nullable(Of Short))
            _clc_flag_draft_invoice_exists = Value
        End Set
    End Property

    Public Property clc_inv_t_bill_fees() As Nullable(Of Double)
        Get
            Return _clc_inv_t_bill_fees
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_inv_t_bill_fees = Value
        End Set
    End Property

    Public Property clc_inv_t_bill_prcnt() As Nullable(Of Double)
        Get
            Return _clc_inv_t_bill_prcnt
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_inv_t_bill_prcnt = Value
        End Set
    End Property

    Public Property clc_phase_t_act_fees() As Nullable(Of Double)
        Get
            Return _clc_phase_t_act_fees
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_phase_t_act_fees = Value
        End Set
    End Property

    Public Property clc_phase_t_act_hrs() As Nullable(Of Double)
        Get
            Return _clc_phase_t_act_hrs
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_phase_t_act_hrs = Value
        End Set
    End Property

    Public Property clc_phase_t_act_prcnt() As Nullable(Of Double)
        Get
            Return _clc_phase_t_act_prcnt
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_phase_t_act_prcnt = Value
        End Set
    End Property

    Public Property clc_phase_t_act_rate() As Nullable(Of Double)
        Get
            Return _clc_phase_t_act_rate
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_phase_t_act_rate = Value
        End Set
    End Property

    Public Property clc_t_prcnt_phase_compl() As Nullable(Of Double)
        Get
            Return _clc_t_prcnt_phase_compl
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_t_prcnt_phase_compl = Value
        End Set
    End Property

    Public Property clc_phase_t_bgt_fees_fix() As Nullable(Of Double)
        Get
            Return _clc_phase_t_bgt_fees_fix
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_phase_t_bgt_fees_fix = Value
        End Set
    End Property

    Public Property clc_phase_t_bgt_fees_hrly() As Nullable(Of Double)
        Get
            Return _clc_phase_t_bgt_fees_hrly
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_phase_t_bgt_fees_hrly = Value
        End Set
    End Property

    Public Property clc_phase_t_bgt_fees_t() As Nullable(Of Double)
        Get
            Return _clc_phase_t_bgt_fees_t
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_phase_t_bgt_fees_t = Value
        End Set
    End Property

    Public Property clc_phase_t_bgt_hrs() As Nullable(Of Double)
        Get
            Return _clc_phase_t_bgt_hrs
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_phase_t_bgt_hrs = Value
        End Set
    End Property

    Public Property clc_phase_t_bgt_prcnt() As Nullable(Of Double)
        Get
            Return _clc_phase_t_bgt_prcnt
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_phase_t_bgt_prcnt = Value
        End Set
    End Property

    Public Property clc_phase_t_bdgt_rate() As Nullable(Of Double)
        Get
            Return _clc_phase_t_bdgt_rate
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_phase_t_bdgt_rate = Value
        End Set
    End Property

    Public Property clc_phase_t_inv_fees_fix() As Nullable(Of Double)
        Get
            Return _clc_phase_t_inv_fees_fix
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_phase_t_inv_fees_fix = Value
        End Set
    End Property

    Public Property clc_phase_t_inv_fees_hrly() As Nullable(Of Double)
        Get
            Return _clc_phase_t_inv_fees_hrly
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_phase_t_inv_fees_hrly = Value
        End Set
    End Property

    Public Property clc_phase_t_inv_fees_remng() As Nullable(Of Double)
        Get
            Return _clc_phase_t_inv_fees_remng
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_phase_t_inv_fees_remng = Value
        End Set
    End Property

    Public Property clc_phase_t_inv_fees_remng_fix() As Nullable(Of Double)
        Get
            Return _clc_phase_t_inv_fees_remng_fix
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_phase_t_inv_fees_remng_fix = Value
        End Set
    End Property

    Public Property clc_phase_t_inv_fees_t() As Nullable(Of Double)
        Get
            Return _clc_phase_t_inv_fees_t
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_phase_t_inv_fees_t = Value
        End Set
    End Property

    Public Property clc_phase_t_inv_prcnt() As Nullable(Of Double)
        Get
            Return _clc_phase_t_inv_prcnt
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_phase_t_inv_prcnt = Value
        End Set
    End Property

    Public Property clc_project_retainer_balance() As Nullable(Of Double)
        Get
            Return _clc_project_retainer_balance
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_project_retainer_balance = Value
        End Set
    End Property

    Public Property clc_t_cost() As Nullable(Of Double)
        Get
            Return _clc_t_cost
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_t_cost = Value
        End Set
    End Property

    Public Property clc_t_invoiced() As Nullable(Of Double)
        Get
            Return _clc_t_invoiced
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_t_invoiced = Value
        End Set
    End Property

    Public Property clc_t_net() As Nullable(Of Double)
        Get
            Return _clc_t_net
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_t_net = Value
        End Set
    End Property

    Public Property clc_t_profit_accrued() As Nullable(Of Double)
        Get
            Return _clc_t_profit_accrued
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_t_profit_accrued = Value
        End Set
    End Property

    Public Property clc_t_profit_cash() As Nullable(Of Double)
        Get
            Return _clc_t_profit_cash
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_t_profit_cash = Value
        End Set
    End Property

    Public Property clc_t_profitability() As Nullable(Of Double)
        Get
            Return _clc_t_profitability
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_t_profitability = Value
        End Set
    End Property

    Public Property clc_last_inv_amnt() As Nullable(Of Double)
        Get
            Return _clc_last_inv_amnt
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_last_inv_amnt = Value
        End Set
    End Property

    Public Property clc_last_inv_date() As Date
        Get
            Return _clc_last_inv_date
        End Get
        Set(ByVal Value As Date)
            _clc_last_inv_date = Value
        End Set
    End Property

    Public Property clc_t_paid() As Nullable(Of Double)
        Get
            Return _clc_t_paid
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_t_paid = Value
        End Set
    End Property

    Public Property clc_t_project_balance() As Nullable(Of Double)
        Get
            Return _clc_t_project_balance
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_t_project_balance = Value
        End Set
    End Property

    Public Property clc_phase_t_act_fees_cap() As Nullable(Of Double)
        Get
            Return _clc_phase_t_act_fees_cap
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_phase_t_act_fees_cap = Value
        End Set
    End Property

    Public Property clc_phase_t_act_hrs_cap() As Nullable(Of Double)
        Get
            Return _clc_phase_t_act_hrs_cap
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_phase_t_act_hrs_cap = Value
        End Set
    End Property

    Public Property clc_phase_t_act_prcnt_cap() As Nullable(Of Double)
        Get
            Return _clc_phase_t_act_prcnt_cap
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_phase_t_act_prcnt_cap = Value
        End Set
    End Property

    Public Property clc_phase_t_act_rate_cap() As Nullable(Of Double)
        Get
            Return _clc_phase_t_act_rate_cap
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_phase_t_act_rate_cap = Value
        End Set
    End Property

    Public Property qb_job_name() As String
        Get
            Return _qb_job_name
        End Get
        Set(ByVal Value As String)
            _qb_job_name = Value
        End Set
    End Property

    Public Property project_folder_path() As String
        Get
            Return _project_folder_path
        End Get
        Set(ByVal Value As String)
            _project_folder_path = Value
        End Set
    End Property

    Public Property clc_phase_t_bdgt_prcnt_fix() As Nullable(Of Double)
        Get
            Return _clc_phase_t_bdgt_prcnt_fix
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_phase_t_bdgt_prcnt_fix = Value
        End Set
    End Property

    Public Property clc_t_credit() As Nullable(Of Double)
        Get
            Return _clc_t_credit
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_t_credit = Value
        End Set
    End Property

    Public Property clc_phase_t_act_prcnt_t() As Nullable(Of Double)
        Get
            Return _clc_phase_t_act_prcnt_t
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_phase_t_act_prcnt_t = Value
        End Set
    End Property

    Public Property clc_phase_t_act_hrs_t() As Nullable(Of Double)
        Get
            Return _clc_phase_t_act_hrs_t
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_phase_t_act_hrs_t = Value
        End Set
    End Property

    Public Property clc_phase_t_act_rate_t() As Nullable(Of Double)
        Get
            Return _clc_phase_t_act_rate_t
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_phase_t_act_rate_t = Value
        End Set
    End Property

    Public Property clc_phase_t_act_fees_t() As Nullable(Of Double)
        Get
            Return _clc_phase_t_act_fees_t
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_phase_t_act_fees_t = Value
        End Set
    End Property

    Public Property clc_phase_t_exps() As Nullable(Of Double)
        Get
            Return _clc_phase_t_exps
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_phase_t_exps = Value
        End Set
    End Property

    Public Property qblinkid() As String
        Get
            Return _qblinkid
        End Get
        Set(ByVal Value As String)
            _qblinkid = Value
        End Set
    End Property

    Public Property clc_phase_t_inv_prcnt_fix() As Nullable(Of Double)
        Get
            Return _clc_phase_t_inv_prcnt_fix
        End Get
        Set(ByVal Value As Nullable(Of Double))
            _clc_phase_t_inv_prcnt_fix = Value
        End Set
    End Property

    Public Property invoice_output() As Nullable(Of Short)
        Get
            Return _invoice_output
        End Get
        Set(ByVal Value As Nullable(Of Short))
            _invoice_output = Value
        End Set
    End Property

    Public Property flag_use_estimated_progress() As Nullable(Of Short)
        Get
            Return _flag_use_estimated_progress
        End Get
        Set(ByVal Value As Nullable(Of Short))
            _flag_use_estimated_progress = Value
        End Set
    End Property

    ''' <summary>
    ''' A new Project holds Nothing here until a caller assigns a list. The save methods do not
    ''' write it to the database.
    ''' </summary>
    Public Property invoiceCollecton() As List(Of Invoice)
        Get
            Return _invoiceCollecton
        End Get
        Set(ByVal Value As List(Of Invoice))
            _invoiceCollecton = Value
        End Set
    End Property

#End Region
#Region "Datadapter_InsertUpdate"
    ''' <summary>
    ''' Filled by Insert_project or Update_project. Each call replaces it, so it only holds the
    ''' table of the latest save made by this instance.
    ''' </summary>
    Private _ds_project As DataSet
    ''' <summary>
    ''' Created anew by each save on Session("cnGlobal"). Its SELECT text fixes the columns of the
    ''' DataSet and, for Update_project, the single row the generated UPDATE targets.
    ''' </summary>
    Private _da_project As SqlClient.SqlDataAdapter
    ''' <summary>
    ''' Derives the INSERT and UPDATE that _da_project runs from the adapter's SELECT. For the
    ''' UPDATE, SqlCommandBuilder needs that SELECT to return a primary key or unique column of
    ''' project.
    ''' </summary>
    Private _cmdBuilder As SqlClient.SqlCommandBuilder

    ''' <summary>
    ''' Makes text fit inside a single-quoted SQL literal by doubling every quote; for example it's
    ''' becomes it''s. A Nothing value becomes an empty string through the &amp; "" concatenation.
    ''' Callers add the surrounding quotes themselves.
    ''' </summary>
    Private Shared Function gf_SqlText(ByVal pValue As String) As String
        Return (pValue & "").Replace("'", "''")
    End Function

    ''' <summary>
    ''' Trims the name and wraps it in square brackets, doubling any ] inside, so a caller's text is
    ''' read as one identifier. For example " project_name " becomes [project_name] and a]b becomes
    ''' [a]]b]. The builder exists only to reach QuoteIdentifier and is disposed at once.
    ''' </summary>
    Private Shared Function gf_SqlIdentifier(ByVal pName As String) As String
        Using lBuilder As New SqlClient.SqlCommandBuilder()
            Return lBuilder.QuoteIdentifier((pName & "").Trim())
        End Using
    End Function

    ''' <summary>
    ''' Opens its own connection from SQLNative's connection string and runs the five-argument
    ''' overload on it. The table is filled before the Using block closes the connection. Both catch
    ''' blocks pass the exception on to the caller.
    ''' </summary>
    Public Shared Function gf_GetProjectColumnValue(ByVal selectcolumnlist As List(Of String), ByVal projectid As Guid, ByVal olclientID As Short, ByVal contactid As Guid?) As DataTable
        Try
            Using _con As New SqlClient.SqlConnection(New SQLNative().ConnectionString)
                If _con.State <> ConnectionState.Open Then _con.Open()
                Return gf_GetProjectColumnValue(selectcolumnlist, projectid, olclientID, contactid, _con)
            End Using
        Catch ex As SqlClient.SqlException
            Throw ex
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Lists one row per project of a contact within an ol_client_id, leaving out Template
    ''' projects. Each row carries two balances computed from transactions:
    ''' clc_project_retainer_balance and clc_t_project_balance. A non-empty pProjId narrows the list
    ''' to that project; it must parse as a Guid, otherwise Guid.Parse throws and the exception
    ''' reaches the caller.
    ''' </summary>
    Public Shared Function gf_GetClientProjects(ByVal clientid As Guid, ByVal olclientID As Short, Optional ByVal pProjId As String = "") As DataTable
        Try
            Using _con As New SqlClient.SqlConnection(New SQLNative().ConnectionString)
                If _con.State <> ConnectionState.Open Then _con.Open()
                Dim _cmd As SqlClient.SqlCommand = _con.CreateCommand
                With _cmd
                    ' Each CASE takes the first WHEN that matches a transaction item. For the
                    ' retainer balance, flag_payment_to_retainer = 1 or flag_payment_from_retainer
                    ' 2 or 3 adds the amount, while flag_payment_from_retainer = 1 or
                    ' flag_refund_retainer = 1 subtracts it. Example: items of 500 and 200 flagged
                    ' that way give 300. The project balance is the finalized invoice total less
                    ' payments, overpayments, credits and retainer draws not flagged as refunds,
                    ' plus refunds. Example: invoiced 1000, paid 400, credited 100, refunded 50
                    ' gives 550.
                    .CommandText = " Select P.project_id ,MAX(P.project_number) AS project_number,MAX(P.project_name)  AS project_name,max(status) as status,isnull(SUM( CASE" +
                        " WHEN TT.flag_payment_to_retainer =1 THEN TI.amount   " +
                         " WHEN TT.flag_payment_to_retainer =1 THEN TI.amount " +
                        " WHEN TT.flag_payment_from_retainer = 3 OR TT.flag_payment_from_retainer = 2 THEN TI.amount " +
                        " WHEN TT.flag_payment_from_retainer =1  then (TI.amount*-1) WHEN TT.flag_refund_retainer=1 then  (TI.amount*-1) ELSE 0 END ) ,0) as clc_project_retainer_balance,  " +
                        " isnull( max(  I.invoice_amount),0) - isnull(SUM (  CASE " +
                        " WHEN  UPPER(TI.trans_type) = 'PAYMENT'" +
                         "     THEN  TI.amount " +
                          " WHEN UPPER(TI.trans_type) = 'OVERPAYMENT' THEN  TI.amount " +
                          " WHEN  UPPER(TI.trans_type) = 'CREDIT' THEN  TI.amount  " +
                          " WHEN  UPPER(TI.trans_type) = 'REFUND' THEN  TI.amount * -1 " +
                          " WHEN  UPPER(TI.trans_type) = 'RETAINER'" +
                        " AND  TT.flag_payment_from_retainer = 1" +
                        "  AND ( TI.flag_retainer_refund IS NULL OR " +
                            " TI.flag_retainer_refund = 0)" +
                         " THEN  TI.amount  ELSE 0  END ) ,0) " +
                         " as clc_t_project_balance " +
                    "     From   project P Left Join  (SELECT SUM(I1.invoice_amount) as invoice_amount ,Project_ID  From Invoice I1 " +
                    " WHERE flag_finalized =1 Group By Project_ID) I ON I.project_id=P.project_id   " +
                     " LEFT JOIN (transaction_table  TT " +
                    " INNER JOIN transaction_items TI ON TT.trans_id=TI.trans_id )  ON TI.project_id=P.project_id    " +
                    "WHERE  p.ol_client_id = @ol_client_id " +
                    "AND   p.contact_id = @contact_id AND p.status != 'Template' "

                    ' The project filter has to be added here, before the GROUP BY and ORDER BY
                    ' text appended next.
                    If pProjId <> String.Empty Then
                        .CommandText &= "AND p.project_id = @project_id "
                    End If
                    .CommandText &= " Group By P.Project_ID ,p.project_number ,p.project_name"
                    .CommandText &= " order by p.project_number ,p.project_name "
                    .CommandType = CommandType.Text
                    .Transaction = Nothing
                    ' add parameters
                    .Parameters.Clear()
                    ' @contact_id receives clientid, so "client" here means the project's
                    ' contact_id.
                    Dim pparam = .Parameters.Add(New SqlClient.SqlParameter("@contact_id", SqlDbType.UniqueIdentifier))
                    pparam.Value = clientid
                    pparam = .Parameters.Add(New SqlClient.SqlParameter("@ol_client_id", SqlDbType.Int))
                    pparam.Value = olclientID
                    If pProjId <> String.Empty Then
                        pparam = .Parameters.Add(New SqlClient.SqlParameter("@project_id", SqlDbType.UniqueIdentifier))
                        ' Parsing happens only when pProjId is non-empty, matching the condition
                        ' that added @project_id to the SQL.
                        pparam.Value = Guid.Parse(pProjId)
                    End If

                End With

                Dim _table As New DataTable("projectdtl")
                Dim _da As New SqlClient.SqlDataAdapter(_cmd)
                ' Fill runs on the connection opened above and leaves it open; the Using block
                ' closes it when the method returns.
                _da.Fill(_table)
                Return _table
            End Using
        Catch ex As SqlClient.SqlException
            Throw ex
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Returns the same one-row table as gf_getProjectInfo for the given id.
    ''' </summary>
    Public Shared Function gf_getProjectInfo2(ByVal projectId As Guid) As DataTable
        Try
            Using _con As New SqlClient.SqlConnection(New SQLNative().ConnectionString)
                If _con.State <> ConnectionState.Open Then _con.Open()
                Return gf_getProjectInfo(projectId)
            End Using
        Catch ex As SqlClient.SqlException
            Throw ex
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Lists projects where user_id is an active project member (flag_active = 1) and whose status
    ''' is outside the excluded list. There is one row per distinct project_Name, Project_number and
    ''' text. textfld picks the column shown as text and orderBy the sort column; gf_SqlIdentifier
    ''' quotes both, so they must be plain column names.
    ''' </summary>
    Public Shared Function gf_getUserProjects(ByVal user_id As Guid, Optional ByVal textfld As String = "project_name", Optional ByVal orderBy As String = "project_Name") As DataTable
        Using _con As New SqlClient.SqlConnection(New SQLNative().ConnectionString)
            If _con.State <> ConnectionState.Open Then _con.Open()
            Dim _cmd As SqlClient.SqlCommand = _con.CreateCommand
            ' Example value for flag 1 and display Design: "<project id> |. 1|.Design". The two
            ' separators differ (" |. " then "|."), so code that splits the value must allow for
            ' both. Under SELECT DISTINCT, SQL Server only accepts ORDER BY items that appear in
            ' the select list. orderBy must therefore name one of the selected columns or text.
            _cmd.CommandText = "SELECT distinct project_Name,Project_number, " + gf_SqlIdentifier(textfld) + " AS text, " +
                "CONVERT(VARCHAR(100), project.project_id) + ' |. '" +
                " + CONVERT(VARCHAR(5), ISNULL(flag_use_tasks_for_time, 0))+ '|.'+ isnull(project_type_display,'') AS value" +
                " From Project " +
                "INNER JOIN Project_Member ON Project.Project_ID=Project_Member.Project_ID " +
                " WHERE  project.status not in( 'Inactive', 'Cancelled', 'Completed','Awarded','Awarded to Competitor','Template','Open') and Project_Member.user_id= @user_id" +
                "  and project_member.flag_active=1 " +
                " order by " + gf_SqlIdentifier(orderBy)
            _cmd.CommandType = CommandType.Text
            _cmd.Transaction = Nothing

            ' add parameters
            With _cmd
                .Parameters.Clear()
                Dim pparam = .Parameters.Add(New SqlClient.SqlParameter("@user_id", SqlDbType.UniqueIdentifier))
                pparam.Value = user_id

                Dim _table As New DataTable("user_projects")
                Dim _da As New SqlClient.SqlDataAdapter(_cmd)
                _da.Fill(_table)
                Return _table
            End With
        End Using
    End Function
    ''' <summary>
    ''' Returns the project's contact_id as text. Any exception during the lookup returns Guid.Empty
    ''' as text instead of propagating.
    ''' </summary>
    Public Shared Function gf_GetProjClientId(ByVal pProjId As String) As String
        Try
            ' The id is embedded as a quoted literal after gf_SqlText doubles any quote in it.
            Dim lSql As String = "SELECT contact_id FROM project WHERE project_id ='" & gf_SqlText(pProjId) & "'"
            Return gf_ExecuteQueryScalar(lSql, HttpContext.Current.Session("cnGlobal")).ToString
        Catch ex As Exception
            Return Guid.Empty.ToString
        End Try
    End Function
    ''' <summary>
    ''' Returns pContactId back when it is stored as the default contact (is_default_contact = 1) of
    ''' the document. Any exception returns Guid.Empty as text instead.
    ''' </summary>
    Public Shared Function gf_GetDocumentContactId(ByVal pDocId As String, ByVal pContactId As String) As String
        Try
            Dim lSql As String = "SELECT contact_id FROM document_contact WHERE document_id ='" & gf_SqlText(pDocId) & "' AND contact_id='" & gf_SqlText(pContactId) & "' AND is_default_contact=1"
            Return gf_ExecuteQueryScalar(lSql, HttpContext.Current.Session("cnGlobal")).ToString
        Catch ex As Exception
            Return Guid.Empty.ToString
        End Try
    End Function
    ''' <summary>
    ''' Returns all columns of one project row, or an empty table named project when the id is not
    ''' found. The connection is never opened here: SqlDataAdapter.Fill opens a closed connection
    ''' itself and closes it again after filling.
    ''' </summary>
    Public Shared Function gf_getProjectInfo(ByVal projectId As Guid) As DataTable
        Using _con As New SqlClient.SqlConnection(New SQLNative().ConnectionString)
            Dim _cmd As New SqlClient.SqlCommand
            _cmd = _con.CreateCommand

            With _cmd
                .CommandText = "SELECT  * FROM project WHERE project_id=@project_id"
                .CommandType = CommandType.Text

                ' add parameters
                .Parameters.Clear()
                Dim pparam = .Parameters.Add(New SqlClient.SqlParameter("@project_id", SqlDbType.UniqueIdentifier))
                pparam.Value = projectId
            End With

            Dim _table As New DataTable("project")
            Dim _da As New SqlClient.SqlDataAdapter(_cmd)
            _da.Fill(_table)

            Return _table
        End Using
    End Function
    ''' <summary>
    ''' Copies a project and its dependent rows under a new id and pNewProjectNumber, one INSERT ...
    ''' SELECT per table on the session connection. Copied child rows first keep their source row's
    ''' id in a pref_* column. Later UPDATEs use it to point parent, phase, job code and task type
    ''' references at the copies. Those back-references are then swapped for the source rows' own
    ''' pref values. With pIsTemplateDupe the copy is made Active and is not opened. Any exception
    ''' ends the copy silently, leaving the statements already run in place.
    ''' </summary>
    Public Shared Function gf_DuplicateProject(ByVal projectId As String, pNewProjectNumber As String, Optional ByRef pIsTemplateDupe As Boolean = False) As Boolean
        Try
            Dim lSql As String = ""

            ' The source id is escaped once here and then embedded in every later statement as it
            ' stands.
            projectId = gf_SqlText(projectId)
            ' The old number is read before anything is inserted. It is the text replaced in the
            ' folder of the project row and in file_unc_path of the copied documents.
            Dim lOldProjNum As String = gf_SqlText(gf_ExecuteQueryScalar("SELECT Project_Number FROM Project WHERE Project_Id='" & projectId & "';", HttpContext.Current.Session("cnGlobal")))
            ' The new id is generated in code rather than with NEWID() because every later
            ' statement needs it, both to fill project_id and to find the new rows again.
            Dim lNewProjectGuid As String = Guid.NewGuid.ToString
            ' pNewProjectNumber itself stays unescaped for lp_OpenNewProject, which compares it
            ' with the preferences counter. This escaped copy is only for SQL literals.
            Dim lNewProjNumSql As String = gf_SqlText(pNewProjectNumber)

            ' This column list and the SELECT list built after it are matched by position only. A
            ' column added to one must be added to the other at the same place.
            lSql = "INSERT INTO project ("
            lSql &= " project_name"
            lSql &= " ,project_leader_id"
            lSql &= " ,contact_id"
            lSql &= ",status"
            lSql &= ",project_number"
            lSql &= ",project_id"
            lSql &= ",ol_client_id"
            lSql &= ",color"
            lSql &= ",create_date"
            lSql &= ",modify_date"
            lSql &= ",flag_internal"
            lSql &= ",originator_id"
            lSql &= ",principle_id"
            lSql &= ",flag_published"
            lSql &= ",flag_rfp"
            lSql &= ",flag_selected_project"
            lSql &= ",flag_slip_approval"
            lSql &= ",sequence_nr"
            lSql &= ",clc_category"
            lSql &= ",flag_billable"
            lSql &= ",created_by_id"
            lSql &= ",modified_by_id"
            lSql &= ",project_type_id"
            lSql &= ",clc_contact_name"
            lSql &= ",clc_project_leader_name"
            lSql &= ",clc_project_type_name"
            lSql &= ",clc_project_principle_name"
            lSql &= ",clc_project_name_full"
            lSql &= ",flag_use_tasks_for_time"
            lSql &= ",flag_inherit_job_code_phases"
            lSql &= ",flag_set_budget_by_percent"
            lSql &= ",user_total_budget_fees"
            lSql &= ",flag_set_rate"
            lSql &= ",folder"
            lSql &= ",clc_slip_status_icon"
            lSql &= ",flag_slips_unbilled"
            lSql &= ",flag_slips_unapproved"
            lSql &= ",flag_slips_onhold"
            lSql &= ",clc_inv_mthd"
            lSql &= ",flag_slips_incomplete"
            lSql &= ",quickview_type"
            lSql &= ",quickview_services"
            lSql &= ",department"
            lSql &= ",project_type_display"
            lSql &= ",clc_code_t_act_fees"
            lSql &= ",clc_code_t_act_hrs"
            lSql &= ",clc_code_t_act_fees_add"
            lSql &= ",clc_code_t_act_hrs_add"
            lSql &= ",clc_code_t_act_prcntg"
            lSql &= ",clc_code_t_act_prcntg_add"
            lSql &= ",clc_code_t_act_rate"
            lSql &= ",clc_code_tot_act_rate_add"
            lSql &= ",clc_code_t_bgt_fees_fix"
            lSql &= ",clc_code_t_bdgt_hrs"
            lSql &= ",clc_code_t_bdgt_fees_fix_add"
            lSql &= ",clc_code_t_bdgt_hrs_add"
            lSql &= ",clc_code_t_bgt_rate"
            lSql &= ",clc_code_t_bdgt_rate_add"
            lSql &= ",clc_code_t_inv_fees"
            lSql &= ",clc_code_t_inv_hrs"
            lSql &= ",clc_code_t_inv_fees_add"
            lSql &= ",clc_code_t_inv_hrs_add"
            lSql &= ",clc_code_t_inv_prcnt"
            lSql &= ",clc_code_t_inv_prcnt_add"
            lSql &= ",clc_code_t_inv_remng"
            lSql &= ",clc_code_t_inv_remng_add"
            lSql &= ",clc_flag_draft_invoice_exists"
            lSql &= ",clc_inv_t_bill_fees"
            lSql &= ",clc_inv_t_bill_prcnt"
            lSql &= ",clc_phase_t_act_fees"
            lSql &= ",clc_phase_t_act_hrs"
            lSql &= ",clc_phase_t_act_prcnt"
            lSql &= ",clc_phase_t_act_rate"
            lSql &= ",clc_t_prcnt_phase_compl"
            lSql &= ",clc_phase_t_bgt_fees_fix"
            lSql &= ",clc_phase_t_bgt_fees_hrly"
            lSql &= ",clc_phase_t_bgt_fees_t"
            lSql &= ",clc_phase_t_bgt_hrs"
            lSql &= ",clc_phase_t_bgt_prcnt"
            lSql &= ",clc_phase_t_bdgt_rate"
            lSql &= ",clc_phase_t_inv_fees_fix"
            lSql &= ",clc_phase_t_inv_fees_hrly"
            lSql &= ",clc_phase_t_inv_fees_remng"
            lSql &= ",clc_phase_t_inv_fees_remng_fix"
            lSql &= ",clc_phase_t_inv_fees_t"
            lSql &= ",clc_phase_t_inv_prcnt"
            lSql &= ",clc_project_retainer_balance"
            lSql &= ",clc_t_cost"
            lSql &= ",clc_t_invoiced"
            lSql &= ",clc_t_net"
            lSql &= ",clc_t_profit_accrued"
            lSql &= ",clc_t_profit_cash"
            lSql &= ",clc_t_profitability"
            lSql &= ",clc_last_inv_amnt"
            lSql &= ",clc_last_inv_date"
            lSql &= ",clc_t_paid"
            lSql &= ",clc_t_project_balance"
            lSql &= ",clc_phase_t_act_fees_cap"
            lSql &= ",clc_phase_t_act_hrs_cap"
            lSql &= ",clc_phase_t_act_prcnt_cap"
            lSql &= ",clc_phase_t_act_rate_cap"
            lSql &= ",qb_job_name"
            lSql &= ",project_folder_path"
            lSql &= ",clc_phase_t_bdgt_prcnt_fix"
            lSql &= ",clc_t_credit"
            lSql &= ",clc_phase_t_act_prcnt_t"
            lSql &= ",clc_phase_t_act_hrs_t"
            lSql &= ",clc_phase_t_act_rate_t"
            lSql &= ",clc_phase_t_act_fees_t"
            lSql &= ",clc_phase_t_exps"
            lSql &= ",qblinkid"
            lSql &= ",clc_phase_t_inv_prcnt_fix"
            lSql &= ",invoice_output"
            lSql &= ",flag_use_estimated_progress) "

            lSql &= "SELECT "
            ' The copy gets a placeholder name here and in clc_project_name_full. The document
            ' step later reads this name back from the new row.
            lSql &= "'Edit Project Name'" ' project_name
            lSql &= ",project_leader_id"
            lSql &= ", contact_id"

            ' A template copy starts Active; any other copy keeps the source's status.
            If pIsTemplateDupe = False Then
                lSql &= ",status"
            Else
                lSql &= ",'Active'" ' status
            End If

            ' The project_number literal uses the escaped form, so a number with a quote in it is
            ' stored as typed.
            lSql &= ",'" & lNewProjNumSql & "'" ' project_number
            lSql &= ",'" & lNewProjectGuid & "'" ' project_id
            lSql &= ",ol_client_id"
            lSql &= ",color"
            ' Date.Now becomes text in the server process's current culture and is sent as a
            ' quoted literal. SQL Server has to accept that format as a date for the insert to
            ' succeed.
            lSql &= ",'" & Date.Now & "'" ' create_date
            lSql &= ",'" & Date.Now & "'" ' modify_date
            lSql &= ",flag_internal"
            lSql &= ",originator_id"
            lSql &= ",principle_id"
            lSql &= ",flag_published"
            lSql &= ",flag_rfp"
            lSql &= ",flag_selected_project"
            lSql &= ",flag_slip_approval"
            lSql &= ",sequence_nr"
            lSql &= ",clc_category"
            lSql &= ",flag_billable"
            ' created_by_id and modified_by_id of the copy are the session user (gs_user_id), not
            ' the source's creator.
            lSql &= ",'" & HttpContext.Current.Session("gs_user_id") & "'" ' created_by_id
            lSql &= ",'" & HttpContext.Current.Session("gs_user_id") & "'" ' modified_by_id
            lSql &= ",project_type_id"
            lSql &= ",clc_contact_name"
            lSql &= ",clc_project_leader_name"
            lSql &= ",clc_project_type_name"
            lSql &= ",clc_project_principle_name"
            lSql &= ",'Edit Project Name'" ' clc_project_name_full
            lSql &= ",flag_use_tasks_for_time"
            lSql &= ",flag_inherit_job_code_phases"
            lSql &= ",flag_set_budget_by_percent"
            lSql &= ",user_total_budget_fees"
            lSql &= ",flag_set_rate"
            ' Example: with old number P-007 and new P-008, a folder ...\P-007\Docs becomes
            ' ...\P-008\Docs. REPLACE changes every occurrence, including any other place in the
            ' path where the old number text appears.
            lSql &= ",REPLACE(folder,'" & lOldProjNum & "','" & lNewProjNumSql & "')" ' folder
            lSql &= ",clc_slip_status_icon"
            lSql &= ",flag_slips_unbilled"
            lSql &= ",flag_slips_unapproved"
            lSql &= ",flag_slips_onhold"
            lSql &= ",clc_inv_mthd"
            lSql &= ",flag_slips_incomplete"
            lSql &= ",quickview_type"
            lSql &= ",quickview_services"
            lSql &= ",department"
            lSql &= ",project_type_display"
            lSql &= ",clc_code_t_act_fees"
            lSql &= ",clc_code_t_act_hrs"
            lSql &= ",clc_code_t_act_fees_add"
            lSql &= ",clc_code_t_act_hrs_add"
            lSql &= ",clc_code_t_act_prcntg"
            lSql &= ",clc_code_t_act_prcntg_add"
            lSql &= ",clc_code_t_act_rate"
            lSql &= ",clc_code_tot_act_rate_add"
            lSql &= ",clc_code_t_bgt_fees_fix"
            lSql &= ",clc_code_t_bdgt_hrs"
            lSql &= ",clc_code_t_bdgt_fees_fix_add"
            lSql &= ",clc_code_t_bdgt_hrs_add"
            lSql &= ",clc_code_t_bgt_rate"
            lSql &= ",clc_code_t_bdgt_rate_add"
            lSql &= ",clc_code_t_inv_fees"
            lSql &= ",clc_code_t_inv_hrs"
            lSql &= ",clc_code_t_inv_fees_add"
            lSql &= ",clc_code_t_inv_hrs_add"
            lSql &= ",clc_code_t_inv_prcnt"
            lSql &= ",clc_code_t_inv_prcnt_add"
            lSql &= ",clc_code_t_inv_remng"
            lSql &= ",clc_code_t_inv_remng_add"
            lSql &= ",clc_flag_draft_invoice_exists"
            lSql &= ",clc_inv_t_bill_fees"
            lSql &= ",clc_inv_t_bill_prcnt"
            lSql &= ",clc_phase_t_act_fees"
            lSql &= ",clc_phase_t_act_hrs"
            lSql &= ",clc_phase_t_act_prcnt"
            lSql &= ",clc_phase_t_act_rate"
            lSql &= ",clc_t_prcnt_phase_compl"
            lSql &= ",clc_phase_t_bgt_fees_fix"
            lSql &= ",clc_phase_t_bgt_fees_hrly"
            lSql &= ",clc_phase_t_bgt_fees_t"
            lSql &= ",clc_phase_t_bgt_hrs"
            lSql &= ",clc_phase_t_bgt_prcnt"
            lSql &= ",clc_phase_t_bdgt_rate"
            lSql &= ",clc_phase_t_inv_fees_fix"
            lSql &= ",clc_phase_t_inv_fees_hrly"
            lSql &= ",clc_phase_t_inv_fees_remng"
            lSql &= ",clc_phase_t_inv_fees_remng_fix"
            lSql &= ",clc_phase_t_inv_fees_t"
            lSql &= ",clc_phase_t_inv_prcnt"
            ' The copy starts with a retainer balance of 0. The other clc_ totals of the project
            ' row are copied as they are.
            lSql &= ",0" ' clc_project_retainer_balance
            lSql &= ",clc_t_cost"
            lSql &= ",clc_t_invoiced"
            lSql &= ",clc_t_net"
            lSql &= ",clc_t_profit_accrued"
            lSql &= ",clc_t_profit_cash"
            lSql &= ",clc_t_profitability"
            lSql &= ",clc_last_inv_amnt"
            lSql &= ",clc_last_inv_date"
            lSql &= ",clc_t_paid"
            lSql &= ",clc_t_project_balance"
            lSql &= ",clc_phase_t_act_fees_cap"
            lSql &= ",clc_phase_t_act_hrs_cap"
            lSql &= ",clc_phase_t_act_prcnt_cap"
            lSql &= ",clc_phase_t_act_rate_cap"
            lSql &= ",qb_job_name"
            lSql &= ",project_folder_path"
            lSql &= ",clc_phase_t_bdgt_prcnt_fix"
            lSql &= ",clc_t_credit"
            lSql &= ",clc_phase_t_act_prcnt_t"
            lSql &= ",clc_phase_t_act_hrs_t"
            lSql &= ",clc_phase_t_act_rate_t"
            lSql &= ",clc_phase_t_act_fees_t"
            lSql &= ",clc_phase_t_exps"
            lSql &= ",NULL" ' qblinkid
            lSql &= ",clc_phase_t_inv_prcnt_fix"
            lSql &= ",invoice_output"
            lSql &= ",flag_use_estimated_progress "
            lSql &= "FROM project WHERE Project_Id='" & projectId & "';"
            ' The project row is inserted first. The document step later reads the new row's
            ' number and name, and lp_OpenNewProject reads its flag_rfp and flag_internal.
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSql)

            'Insert into Project_Address

            lSql = "INSERT INTO Project_Address ("
            lSql &= " project_address_id"
            lSql &= ",project_id"
            lSql &= ",ol_client_id"
            lSql &= ",project_address1"
            lSql &= ",project_address2"
            lSql &= ",project_city"
            lSql &= ",project_status"
            lSql &= ",project_zip"
            lSql &= ",project_state"
            lSql &= ",project_country) "

            lSql &= "SELECT "
            ' The address id is generated in code, so every address row copied by this single
            ' statement receives the same id.
            lSql &= "'" & Guid.NewGuid.ToString & "'" ' project_address_id
            lSql &= ",'" & lNewProjectGuid & "'" ' project_id
            lSql &= ",ol_client_id"
            lSql &= ",project_address1"
            lSql &= ",project_address2"
            lSql &= ",project_city"
            lSql &= ",project_status"
            lSql &= ",project_zip"
            lSql &= ",project_state"
            lSql &= ",project_country "
            ' Only address rows of the source project are copied, and none are created when it has
            ' none. The same holds for each later table.
            lSql &= "FROM Project_Address WHERE Project_Id='" & projectId & "';"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSql)

            'Insert into Project_Member

            lSql = "INSERT INTO project_member ("
            lSql &= "project_member_id"
            lSql &= ",project_team_id"
            lSql &= ",role_id"
            lSql &= ",ol_client_id"
            lSql &= ",shuffle"
            lSql &= " ,sort_order"
            lSql &= ",bill_rate"
            lSql &= ",flag_active"
            lSql &= ",flag_approve_slips"
            lSql &= " ,flag_use_for_proposal"
            lSql &= " ,user_bio"
            lSql &= " ,user_id"
            lSql &= " ,project_id"
            lSql &= ",user_photo"
            lSql &= ",clc_total_amount_time"
            lSql &= ",clc_total_hours_time"
            lSql &= ",clc_total_amount_expense"
            lSql &= " ,clc_total_hours_expense"
            lSql &= " ,create_date"
            lSql &= " ,modify_date"
            lSql &= ",created_by_id"
            lSql &= " ,modified_by_id"
            lSql &= " ,member_role"
            lSql &= ",qblinkid) "

            lSql &= "SELECT "
            ' Each copied member gets its own NEWID(). The four clc_total columns are cleared, so
            ' the copy starts with no recorded time or expense totals.
            lSql &= "NEWID()"
            lSql &= ",project_team_id"
            lSql &= ",role_id"
            lSql &= ",ol_client_id"
            lSql &= ",shuffle"
            lSql &= " ,sort_order"
            lSql &= ",bill_rate"
            lSql &= ",flag_active"
            lSql &= ",flag_approve_slips"
            lSql &= " ,flag_use_for_proposal"
            lSql &= " ,user_bio"
            lSql &= " ,user_id"
            ' Only project_id changes for each member; the role, rates and flags are carried over
            ' from the source members.
            lSql &= ",'" & lNewProjectGuid & "'" ' project_id
            lSql &= ",user_photo"
            lSql &= ",NULL" ' clc_total_amount_time
            lSql &= ",NULL" ' clc_total_hours_time
            lSql &= ",NULL" ' clc_total_amount_expense
            lSql &= ",NULL" ' clc_total_hours_expense
            ' The create and modify dates of copied members are the time of copying, not the
            ' source dates.
            lSql &= ",'" & Date.Now & "'" ' create_date
            lSql &= ",'" & Date.Now & "'" ' modify_date
            lSql &= ",'" & HttpContext.Current.Session("gs_user_id") & "'" ' created_by_id
            lSql &= ",'" & HttpContext.Current.Session("gs_user_id") & "'" ' modified_by_id
            lSql &= ",member_role"
            lSql &= ",NULL " ' qblinkid
            lSql &= "FROM project_member WHERE Project_Id='" & projectId & "';"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSql)

            'Insert into project_contact

            lSql = "INSERT INTO project_contact ("
            lSql &= "project_contact_id"
            lSql &= ",is_active"
            lSql &= ",contact_id"
            lSql &= " ,is_default"
            lSql &= ",project_number"
            lSql &= ",project_id"
            lSql &= ",contact_role"
            lSql &= " ,sort_order"
            lSql &= " ,shuffle"
            lSql &= ",ol_client_id"
            lSql &= ",role_id"
            lSql &= ",qblinkid) "

            lSql &= "SELECT "
            ' Each copied contact link gets its own NEWID(). project_contact also stores a
            ' project_number, so it takes the new number.
            lSql &= "NEWID()"
            lSql &= ",is_active"
            lSql &= ",contact_id"
            lSql &= " ,is_default"
            lSql &= ",'" & lNewProjNumSql & "'" ' project_number
            lSql &= ",'" & lNewProjectGuid & "'" ' project_id
            lSql &= ",contact_role"
            lSql &= " ,sort_order"
            lSql &= " ,shuffle"
            lSql &= ",ol_client_id"
            lSql &= ",role_id"
            lSql &= ",NULL " ' qblinkid
            lSql &= "FROM project_contact WHERE Project_Id='" & projectId & "';"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSql)

            'Insert into project_phase

            lSql = "INSERT INTO project_phase ("
            lSql &= "project_phase_id "
            lSql &= ",flag_active"
            lSql &= ",hourly_fee"
            lSql &= ",flag_hourly_cap"
            lSql &= ",flag_hourly_fee"
            lSql &= ",phase_name"
            lSql &= ",project_id"
            lSql &= ",flag_show_on_invoice"
            lSql &= ",sort_order"
            lSql &= ",shuffle"
            lSql &= ",phase_type"
            lSql &= ",ol_client_id"
            lSql &= ",parent_id"
            lSql &= ",pref_phase_id"
            lSql &= ",flag_tasks_loaded"
            lSql &= ",budget_fees_hourly"
            lSql &= ",budget_fees_fixed"
            lSql &= ",budget_hours"
            lSql &= ",clc_actual_fees_total"
            lSql &= ",clc_actual_hours"
            lSql &= ",clc_budget_hours"
            lSql &= ",clc_variance_hours"
            lSql &= ",clc_variance_fees_total"
            lSql &= ",clc_budget_fees_fixed"
            lSql &= ",node_expanded"
            lSql &= ",node_last_child"
            lSql &= ",node_has_children"
            lSql &= ",node_is_parent"
            lSql &= ",clc_actual_percent"
            lSql &= ",clc_actual_rate"
            lSql &= ",clc_budget_fees_hourly"
            lSql &= ",clc_budget_percent"
            lSql &= ",clc_invoiced_fees_fixed"
            lSql &= ",clc_invoiced_fees_hourly"
            lSql &= ",clc_invoiced_fees_remaining"
            lSql &= ",clc_invoiced_percent"
            lSql &= ",clc_budget_rate"
            lSql &= ",clc_node_symbol"
            lSql &= ",clc_node_type"
            lSql &= ",clc_budget_fees_total"
            lSql &= ",budget_percent"
            lSql &= ",budget_rate"
            lSql &= ",invoice_bill_percent"
            lSql &= ",invoice_bill_fees"
            lSql &= ",clc_invoiced_fees_remaining_t"
            lSql &= ",clc_invoice_bill_fees"
            lSql &= ",clc_invoice_bill_percent"
            lSql &= ",node_expanded_for_billing"
            lSql &= ",clc_qv_cost"
            lSql &= ",clc_qv_remaining"
            lSql &= ",clc_qv_billed"
            lSql &= ",clc_actual_hours_cap"
            lSql &= ",clc_tasks_actual_hours"
            lSql &= ",clc_tasks_budget_hours"
            lSql &= ",clc_tasks_percent"
            lSql &= ",clc_actual_fees_total_cap"
            lSql &= ",clc_budget_percent_fixed"
            lSql &= ",clc_quickview_bars"
            lSql &= ",clc_expenses"
            lSql &= ",clc_t_bdgt_hrs_compl_tsks"
            lSql &= ",invoiced_amount_matrix"
            lSql &= ",invoiced_amount_time"
            lSql &= ",clc_actual_percent_cap"
            lSql &= ",qblinkid"
            lSql &= ",clc_display_phasename"
            lSql &= ",clc_actual_fees_cap_hrly"
            lSql &= ",clc_actual_hours_cap_hrly"
            lSql &= ",clc_actual_percent_cap_hrly"
            lSql &= ",parent_id_copy"
            lSql &= ",clc_expenses_reimb"
            lSql &= ",clc_invoiced_fees_add"
            lSql &= ",modify_date"
            lSql &= ",clc_tasks_percent_estimated, invoice_sort_order, node_level) "

            lSql &= "SELECT "
            ' Each copied phase gets a new id. The source id goes into pref_phase_id, a few
            ' columns below.
            lSql &= "NEWID()" ' project_phase_id
            lSql &= ",flag_active"
            lSql &= ",hourly_fee"
            lSql &= ",flag_hourly_cap"
            lSql &= ",flag_hourly_fee"
            lSql &= ",phase_name"
            lSql &= ",'" & lNewProjectGuid & "'" ' project_id
            lSql &= ",flag_show_on_invoice"
            lSql &= ",sort_order"
            lSql &= ",shuffle"
            lSql &= ",phase_type"
            lSql &= ",ol_client_id"
            ' parent_id still holds source phase ids at this point. The UPDATE that follows the
            ' insert rewrites it.
            lSql &= ",parent_id"
            ' pref_phase_id of each copy temporarily holds the id of the phase it was copied from.
            ' The parent, phase-job-code, task-type and task remaps below all join on it.
            lSql &= ",project_phase_id" ' pref_phase_id
            lSql &= ",flag_tasks_loaded"
            lSql &= ",budget_fees_hourly"
            lSql &= ",budget_fees_fixed"
            lSql &= ",budget_hours"
            ' Actual and invoiced figures of copied phases are cleared, while budget figures and
            ' tree flags are copied.
            lSql &= ",NULL" ' clc_actual_fees_total
            lSql &= ",NULL" ' clc_actual_hours
            lSql &= ",clc_budget_hours"
            lSql &= ",clc_variance_hours"
            lSql &= ",clc_variance_fees_total"
            lSql &= ",clc_budget_fees_fixed"
            lSql &= ",node_expanded"
            lSql &= ",node_last_child"
            lSql &= ",node_has_children"
            lSql &= ",node_is_parent"
            lSql &= ",clc_actual_percent"
            lSql &= ",NULL" ' clc_actual_rate
            lSql &= ",clc_budget_fees_hourly"
            lSql &= ",clc_budget_percent"
            lSql &= ",NULL" ' clc_invoiced_fees_fixed
            lSql &= ",NULL" ' clc_invoiced_fees_hourly
            lSql &= ",clc_invoiced_fees_remaining"
            lSql &= ",NULL" ' clc_invoiced_percent
            lSql &= ",clc_budget_rate"
            lSql &= ",clc_node_symbol"
            lSql &= ",clc_node_type"
            lSql &= ",clc_budget_fees_total"
            lSql &= ",budget_percent"
            lSql &= ",budget_rate"
            lSql &= ",NULL" ' invoice_bill_percent
            lSql &= ",NULL" ' invoice_bill_fees
            lSql &= ",clc_invoiced_fees_remaining_t"
            lSql &= ",NULL" ' clc_invoice_bill_fees
            lSql &= ",NULL" ' clc_invoice_bill_percent
            lSql &= ",node_expanded_for_billing"
            lSql &= ",clc_qv_cost"
            lSql &= ",clc_qv_remaining"
            lSql &= ",clc_qv_billed"
            lSql &= ",NULL" ' clc_actual_hours_cap
            lSql &= ",clc_tasks_actual_hours"
            lSql &= ",clc_tasks_budget_hours"
            ' Task progress of each copied phase restarts at 0, as does the estimated percent at
            ' the end of the list.
            lSql &= ",0 as clc_tasks_percent"
            lSql &= ",NULL" ' clc_actual_fees_total_cap
            lSql &= ",clc_budget_percent_fixed"
            lSql &= ",clc_quickview_bars"
            lSql &= ",clc_expenses"
            lSql &= ",clc_t_bdgt_hrs_compl_tsks"
            lSql &= ",invoiced_amount_matrix"
            lSql &= ",invoiced_amount_time"
            lSql &= ",NULL" ' clc_actual_percent_cap
            lSql &= ",NULL" ' qblinkid
            lSql &= ",clc_display_phasename"
            lSql &= ",NULL" ' clc_actual_fees_cap_hrly
            lSql &= ",NULL" ' clc_actual_hours_cap_hrly
            lSql &= ",NULL" ' clc_actual_percent_cap_hrly
            lSql &= ",parent_id_copy"
            lSql &= ",clc_expenses_reimb"
            lSql &= ",clc_invoiced_fees_add"
            lSql &= ",'" & Date.Now & "'" ' modify_date
            lSql &= ",0 as clc_tasks_percent_estimated, invoice_sort_order, node_level "
            lSql &= "FROM project_phase WHERE Project_Id='" & projectId & "';"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSql)

            ' Points each copied phase's parent_id at the copy of its old parent, found as the new
            ' phase whose pref_phase_id equals the old parent id. Example: source phase B sits
            ' under A; after the insert the copies are A' (pref A) and B' (parent A), and this
            ' sets B'.parent_id to A'.
            lSql = "UPDATE project_phase SET parent_id = PT.project_phase_id FROM project_phase INNER JOIN project_phase PT ON project_phase.parent_id = PT.pref_phase_id WHERE project_phase.project_id = '" & lNewProjectGuid & "'"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSql)

            'Now Job_code

            lSql = "INSERT INTO project_job_code ("
            lSql &= "project_job_code_id"
            lSql &= ",flag_active"
            lSql &= ",bill_rate"
            lSql &= ",budget_fees"
            lSql &= ",budget_hours"
            lSql &= ",flag_cap"
            lSql &= ",project_id"
            lSql &= ",sort_order"
            lSql &= ",shuffle"
            lSql &= ",ol_client_id"
            lSql &= ",job_code_name"
            lSql &= ",parent_id"
            lSql &= ",pref_job_code_id"
            lSql &= ",node_expanded"
            lSql &= ",node_has_children"
            lSql &= ",node_last_child"
            lSql &= ",node_is_parent"
            lSql &= ",clc_actual_fees"
            lSql &= ",clc_actual_hours"
            lSql &= ",clc_actual_percent"
            lSql &= ",clc_actual_rate"
            lSql &= ",clc_budget_rate"
            lSql &= ",clc_invoiced_fees"
            lSql &= ",clc_invoiced_percent"
            lSql &= ",clc_invoiced_remaining"
            lSql &= ",budget_rate"
            lSql &= ",tax_slipspecific_rate"
            lSql &= ",tax_tworates_userate1"
            lSql &= ",tax_tworates_userate2"
            lSql &= ",clc_qv_cost"
            lSql &= ",clc_qv_billed"
            lSql &= ",clc_qv_remaining"
            lSql &= ",clc_budget_hours"
            lSql &= ",clc_budget_fees"
            lSql &= ",clc_quickview_bars"
            lSql &= ",qblinkid"
            lSql &= ",clc_display_jobcodename"
            lSql &= ",parent_id_copy"
            lSql &= ",modify_date"
            lSql &= ",QBAccountId1"
            lSql &= ",QBAccountId2) "

            lSql &= "SELECT "
            ' Each copied job code gets a new id. The source id goes into pref_job_code_id a few
            ' columns below, as with phases.
            lSql &= "NEWID()" ' project_job_code_id
            lSql &= ",flag_active"
            lSql &= ",bill_rate"
            lSql &= ",budget_fees"
            lSql &= ",budget_hours"
            lSql &= ",flag_cap"
            lSql &= ",'" & lNewProjectGuid & "'" ' project_id
            lSql &= ",sort_order"
            lSql &= ",shuffle"
            lSql &= ",ol_client_id"
            lSql &= ",job_code_name"
            lSql &= ",parent_id"
            ' Temporary back-reference to the source job code, used by the parent remap and the
            ' phase-job-code remap.
            lSql &= ",project_job_code_id" ' pref_job_code_id
            lSql &= ",node_expanded"
            lSql &= ",node_has_children"
            lSql &= ",node_last_child"
            lSql &= ",node_is_parent"
            ' Unlike phases, job codes keep their actual, invoiced and quickview figures; only
            ' qblinkid and the two QBAccountId columns are cleared.
            lSql &= ",clc_actual_fees"
            lSql &= ",clc_actual_hours"
            lSql &= ",clc_actual_percent"
            lSql &= ",clc_actual_rate"
            lSql &= ",clc_budget_rate"
            lSql &= ",clc_invoiced_fees"
            lSql &= ",clc_invoiced_percent"
            lSql &= ",clc_invoiced_remaining"
            lSql &= ",budget_rate"
            lSql &= ",tax_slipspecific_rate"
            lSql &= ",tax_tworates_userate1"
            lSql &= ",tax_tworates_userate2"
            lSql &= ",clc_qv_cost"
            lSql &= ",clc_qv_billed"
            lSql &= ",clc_qv_remaining"
            lSql &= ",clc_budget_hours"
            lSql &= ",clc_budget_fees"
            lSql &= ",clc_quickview_bars"
            lSql &= ",NULL" ' qblinkid
            lSql &= ",clc_display_jobcodename"
            lSql &= ",parent_id_copy"
            lSql &= ",'" & Date.Now & "'" ' modify_date
            lSql &= ",NULL" ' QBAccountId1
            lSql &= ",NULL " ' QBAccountId2
            lSql &= "FROM project_job_code WHERE Project_Id='" & projectId & "';"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSql)

            ' Rewrites parent_id of the new project's job codes the same way as for phases,
            ' through pref_job_code_id.
            lSql = "UPDATE project_job_code SET parent_id = PT.project_job_code_id FROM project_job_code INNER JOIN project_job_code PT ON project_job_code.parent_id = PT.pref_job_code_id WHERE project_job_code.project_id = '" & lNewProjectGuid & "'"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSql)

            'Insert into project_phase_job_code


            lSql = "INSERT INTO project_phase_job_code ("
            lSql &= "project_phase_job_code_id "
            lSql &= " ,project_phase_id"
            lSql &= ",project_job_code_id"
            lSql &= ",ol_client_id) "

            lSql &= "SELECT "
            ' Each copied phase-job-code link gets a new id, while its phase and job code ids
            ' still name source rows.
            lSql &= "NEWID()" ' project_phase_job_code_id
            lSql &= ",project_phase_job_code.project_phase_id" ' project_phase_id
            lSql &= " ,project_job_code_id" ' project_job_code_id
            ' 99 tags the link rows inserted here so the two UPDATEs after this one can find them.
            ' The second of those replaces the tag with the phase's ol_client_id.
            lSql &= ",99 " ' ol_client_id
            ' The join selects the link rows that belong to the source project's phases.
            lSql &= "FROM project_phase inner join project_phase_job_code ON project_phase.[project_phase_id]=project_phase_job_code.project_phase_id "
            lSql &= "WHERE Project_Id='" & projectId & "';"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSql)

            ' Moves each tagged link to the copied job code, found as the job code whose
            ' pref_job_code_id equals the link's old job code id. This has to run before the phase
            ' remap, because that step removes the 99 tag.
            lSql = "UPDATE project_phase_job_code SET project_job_code_id = project_job_code.project_job_code_id FROM project_job_code INNER JOIN project_phase_job_code PT ON PT.project_job_code_id = project_job_code.pref_job_code_id WHERE PT.ol_client_id = 99"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSql)

            ' Moves each tagged link to the copied phase and, in the same statement, takes
            ' ol_client_id from that phase, which removes the tag.
            lSql = "UPDATE project_phase_job_code SET project_phase_id = project_phase.project_phase_id, ol_client_id = project_phase.ol_client_id FROM project_phase INNER JOIN project_phase_job_code PT ON PT.project_phase_id = project_phase.pref_phase_id WHERE PT.ol_client_id = 99"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSql)

            ' Replaces each copied job code's back-reference with the pref_job_code_id of its
            ' source row. After this, a copy refers to whatever the source referred to. The
            ' phase-job-code remap above has to run first, because it needs the back-reference.
            lSql = "UPDATE project_job_code SET pref_job_code_id = PJC.pref_job_code_id FROM project_job_code INNER JOIN project_job_code PJC ON project_job_code.pref_job_code_id = PJC.project_job_code_id WHERE project_job_code.project_id = '" & lNewProjectGuid & "'"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSql)

            'Now Task Types
            lSql = "INSERT INTO project_task_type ("
            lSql &= "project_task_type_id "
            lSql &= ",description"
            lSql &= ",project_phase_id"
            lSql &= ",pref_task_type_id"
            lSql &= ",ol_client_id) "

            lSql &= "SELECT "
            ' Each copied task type gets a new id, and its source id goes into pref_task_type_id.
            lSql &= "NEWID()" ' project_task_type_id
            lSql &= ",description"
            lSql &= ",project_task_type.project_phase_id"
            lSql &= ",project_task_type_id" ' pref_task_type_id
            ' 99 tags the copied task types. Unlike the link rows, they keep the tag until the
            ' later UPDATE that copies ol_client_id from the source task type.
            lSql &= ",99 " ' ol_client_id
            lSql &= "FROM project_phase inner join project_task_type ON project_phase.[project_phase_id]=project_task_type.project_phase_id "
            lSql &= "WHERE Project_Id='" & projectId & "';"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSql)

            ' Moves each tagged task type to the copied phase, found through that phase's
            ' pref_phase_id. Its ol_client_id stays 99.
            lSql = "UPDATE project_task_type SET project_phase_id = project_phase.project_phase_id FROM project_phase INNER JOIN project_task_type PT ON PT.project_phase_id = project_phase.pref_phase_id WHERE PT.ol_client_id = 99"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSql)

            'Insert into Project_Task

            lSql = "INSERT INTO project_task ("
            lSql &= "project_task_id"
            lSql &= ",task_comment"
            lSql &= " ,completed_by_id"
            lSql &= ",pref_task_id"
            lSql &= " ,phase_id"
            lSql &= ",project_id"
            lSql &= ",sort_order"
            lSql &= " ,shuffle"
            lSql &= ",status"
            lSql &= " ,task"
            lSql &= " ,ol_client_id"
            lSql &= " ,parent_id"
            lSql &= ",project_task_type_id"
            lSql &= " ,budget_hours"
            lSql &= " ,budget_amount"
            lSql &= ",clc_actual_amount"
            lSql &= ",clc_actual_hours"
            lSql &= " ,clc_actual_start_date"
            lSql &= " ,clc_actual_complete_date"
            lSql &= ",budget_start_date"
            lSql &= " ,budget_complete_date"
            lSql &= ",dependency_task_id"
            lSql &= " ,dependency_type_id"
            lSql &= " ,dependency_offset_hrs"
            lSql &= " ,clc_variance_start_date"
            lSql &= " ,clc_variance_complete_date"
            lSql &= ",clc_variance_amount"
            lSql &= ",clc_variance_hours"
            lSql &= " ,clc_percent_complete_actual"
            lSql &= ",create_date"
            lSql &= ",created_by_id"
            lSql &= ",modify_date"
            lSql &= ",modified_by_id"
            lSql &= ",node_expanded"
            lSql &= " ,node_has_children"
            lSql &= " ,node_is_parent"
            lSql &= " ,node_last_child"
            lSql &= ",clc_node_symbol"
            lSql &= ",clc_node_type"
            lSql &= " ,percent_complete_estimated) "

            lSql &= "SELECT "
            ' Each copied task gets a new id, and its source id goes into pref_task_id just below.
            lSql &= "NEWID()" ' project_task_id
            lSql &= ",task_comment"
            ' Every copied task restarts with no completer, the Pending status, and no actual
            ' figures, dates, variances or estimated progress. Budget hours, amount and
            ' dependencies are kept.
            lSql &= ",NULL" ' completed_by_id
            lSql &= ",project_task_id" ' pref_task_id
            lSql &= " ,phase_id"
            lSql &= ",'" & lNewProjectGuid & "'" ' project_id
            lSql &= ",sort_order"
            lSql &= " ,shuffle"
            lSql &= ",'Pending'" ' status
            lSql &= " ,task"
            ' Tags the copied tasks with 99, so the phase and task-type remaps below can find
            ' them.
            lSql &= " ,99" ' ol_client_id
            lSql &= " ,parent_id"
            lSql &= ",project_task_type_id"
            lSql &= " ,budget_hours"
            lSql &= " ,budget_amount"
            lSql &= ",NULL" ' clc_actual_amount
            lSql &= ",NULL" ' clc_actual_hours
            lSql &= " ,NULL" ' clc_actual_start_date
            lSql &= " ,NULL" ' clc_actual_complete_date
            lSql &= ",NULL" ' budget_start_date
            lSql &= " ,NULL" ' budget_complete_date
            lSql &= ",dependency_task_id"
            lSql &= " ,dependency_type_id"
            lSql &= " ,dependency_offset_hrs"
            lSql &= " ,NULL" ' clc_variance_start_date
            lSql &= " ,NULL" ' clc_variance_complete_date
            lSql &= ",NULL" ' clc_variance_amount
            lSql &= ",NULL" ' clc_variance_hours
            lSql &= " ,NULL" ' clc_percent_complete_actual
            lSql &= ",'" & Date.Now & "'" ' create_date
            lSql &= ",'" & HttpContext.Current.Session("gs_user_id") & "'" ' created_by_id
            lSql &= ",'" & Date.Now & "'" ' modify_date
            lSql &= ",'" & HttpContext.Current.Session("gs_user_id") & "'" ' modified_by_id
            lSql &= ",node_expanded"
            lSql &= " ,node_has_children"
            lSql &= " ,node_is_parent"
            lSql &= " ,node_last_child"
            lSql &= ",clc_node_symbol"
            lSql &= ",clc_node_type"
            lSql &= " ,NULL " ' percent_complete_estimated
            lSql &= "FROM project_task WHERE Project_Id='" & projectId & "';"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSql)

            ' Rewrites parent_id of the new project's tasks through pref_task_id, as was done for
            ' phases.
            lSql = "UPDATE project_task SET parent_id = PT.project_task_id FROM project_task INNER JOIN project_task PT ON project_task.parent_id = PT.pref_task_id WHERE project_task.project_id = '" & lNewProjectGuid & "'"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSql)

            ' Moves each tagged task to the copied phase, found through that phase's
            ' pref_phase_id.
            lSql = "UPDATE project_task SET phase_id = project_phase.project_phase_id FROM project_phase INNER JOIN project_task PT ON PT.phase_id = project_phase.pref_phase_id WHERE PT.ol_client_id = 99"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSql)

            ' Moves each tagged task to the copied task type whose pref_task_type_id equals the
            ' task's old type id. It also copies that type's ol_client_id, which is still the 99
            ' tag at this point, so the tasks stay tagged. Tasks without a type are not joined and
            ' keep 99 as well.
            lSql = "UPDATE project_task SET project_task_type_id = PT.project_task_type_id, ol_client_id = PT.ol_client_id FROM project_task INNER JOIN project_task_type PT ON PT.pref_task_type_id = project_task.project_task_type_id WHERE project_task.ol_client_id = 99"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSql)

            ' Swaps each copied phase's back-reference for the source phase's pref_phase_id and
            ' copies the source's ol_client_id. It has to come after every step that finds copies
            ' through pref_phase_id.
            lSql = "UPDATE project_phase SET pref_phase_id = PP.pref_phase_id, ol_client_id = PP.ol_client_id FROM project_phase PP INNER JOIN project_phase ON PP.project_phase_id = project_phase.pref_phase_id"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSql)

            ' By the join condition, the pref_job_code_id written here equals the value already
            ' held. In effect only ol_client_id is copied from the job code it points to.
            lSql = "UPDATE project_job_code SET pref_job_code_id = PP.project_job_code_id, ol_client_id = PP.ol_client_id FROM project_job_code PP INNER JOIN project_job_code ON PP.project_job_code_id = project_job_code.pref_job_code_id"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSql)

            ' The pref value written equals the one already held, so for a copied type the effect
            ' is to replace the 99 tag with the source task type's ol_client_id. This must run
            ' while pref_task_type_id still names the source, before the swap below.
            lSql = "UPDATE project_task_type SET pref_task_type_id = PP.project_task_type_id, ol_client_id = PP.ol_client_id FROM project_task_type PP INNER JOIN project_task_type ON PP.project_task_type_id = project_task_type.pref_task_type_id"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSql)

            ' Same pattern for tasks: the 99 tag is replaced with the ol_client_id of the source
            ' task, while pref_task_id still points at it.
            lSql = "UPDATE project_task SET pref_task_id = PP.project_task_id, ol_client_id = PP.ol_client_id FROM project_task PP INNER JOIN project_task ON PP.project_task_id = project_task.pref_task_id"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSql)

            ' Swaps each copied task type's back-reference for its source's pref_task_type_id. The
            ' subquery limits the source rows to task types on phases of the source project.
            lSql = "UPDATE project_task_type SET pref_task_type_id = PTT.pref_task_type_id FROM project_task_type INNER JOIN project_task_type PTT ON project_task_type.pref_task_type_id = PTT.project_task_type_id WHERE PTT.project_phase_id IN (SELECT project_phase_id FROM project_phase WHERE project_id = '" & projectId & "'); "
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSql)

            ' Swaps each copied task's back-reference for its source task's pref_task_id. With
            ' this, all temporary back-references of the copy are gone.
            lSql = "UPDATE project_task SET pref_task_id = PT.pref_task_id FROM project_task  INNER JOIN project_task PT ON project_task.pref_task_id = PT.project_task_id WHERE project_task.project_id = '" & lNewProjectGuid & "'; "
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSql)

            'Now Milestones
            lSql = "INSERT INTO event ("
            lSql &= "Project_id"
            lSql &= ",create_date"
            lSql &= ",modify_date"
            lSql &= ",created_by_id"
            lSql &= ",modified_by_id"

            lSql &= ", event_date"
            lSql &= ", start_datetime"
            lSql &= ", duration"
            lSql &= ", end_datetime"
            lSql &= ",flag_progress_done"
            lSql &= ", progress_done_date"
            lSql &= ", ol_client_id"
            lSql &= ", GUIDevent_id"
            lSql &= " ,all_day_event"
            lSql &= " ,csi_id"
            lSql &= " ,description"
            lSql &= ",name"
            lSql &= " ,user_ids"
            lSql &= " ,submittal_id"
            lSql &= " ,event_type_id"
            lSql &= " ,flag_repeating_event"
            lSql &= " ,flag_all_day_event"
            lSql &= " ,clc_flag_outlook"
            lSql &= " ,clc_eventstatus"
            lSql &= ",event_type"
            lSql &= " ,pref_milestone_id"
            lSql &= " ,event_recurrence_id"
            lSql &= " ,clc_event_conflict"
            lSql &= " ,csi_description"
            lSql &= " ,sort_order"
            lSql &= ",comments) "


            lSql &= "SELECT "
            ' Copied events are attached to the new project and stamped with the time of copying
            ' and the session user.
            lSql &= "'" & lNewProjectGuid & "'" ' Project_id
            lSql &= ",'" & Date.Now & "'" ' create_date
            lSql &= ",'" & Date.Now & "'" ' modify_date
            lSql &= ",'" & HttpContext.Current.Session("gs_user_id") & "'" ' created_by_id
            lSql &= ",'" & HttpContext.Current.Session("gs_user_id") & "'" ' modified_by_id

            ' The event date, start, duration, end and progress of the copies are cleared. Each
            ' copy gets a new GUIDevent_id from NewID().
            lSql &= ", NULL" ' event_date
            lSql &= ", NULL" ' start_datetime
            lSql &= ", NULL" ' duration
            lSql &= ", NULL" ' end_datetime
            lSql &= ",NULL" ' flag_progress_done
            lSql &= ", NULL" ' progress_done_date
            lSql &= ", ol_client_id"
            lSql &= ", NewID()" ' GUIDevent_id
            lSql &= " ,all_day_event"
            lSql &= " ,csi_id"
            lSql &= " ,description"
            lSql &= ",name"
            lSql &= " ,user_ids"
            lSql &= " ,submittal_id"
            lSql &= " ,event_type_id"
            lSql &= " ,flag_repeating_event"
            lSql &= " ,flag_all_day_event"
            lSql &= " ,clc_flag_outlook"
            lSql &= " ,clc_eventstatus"
            lSql &= ",event_type"
            lSql &= " ,pref_milestone_id"
            lSql &= " ,event_recurrence_id"
            lSql &= " ,clc_event_conflict"
            lSql &= " ,csi_description"
            lSql &= " ,sort_order"
            lSql &= ",comments "
            ' Only the source's events with the one event_type_id named in this filter are copied;
            ' its other events are not.
            lSql &= "FROM event WHERE Project_Id='" & projectId & "' AND event_type_id ='00000001-0000-0000-0000-000000000000';"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSql)

            'Insert into project_bill

            lSql = "INSERT INTO project_bill ("
            lSql &= "project_bill_id "
            lSql &= ",project_id"
            lSql &= ",ol_client_id"
            lSql &= " ,charge_status"
            lSql &= " ,flag_compound_interest"
            lSql &= ",interest_rate"
            lSql &= ",interest_terms"
            lSql &= ",last_invoice_amount"
            lSql &= ",last_invoice_date"
            lSql &= ",last_invoice_no"
            lSql &= ",payment_terms"
            lSql &= ",previous_balance"
            lSql &= ",project_balance_adjustment"
            lSql &= ",invoice_method"
            lSql &= " ,flag_cap"
            lSql &= ",hourly_cap_amount"
            lSql &= ",adjustment_type"
            lSql &= " ,adjustment_by"
            lSql &= ",adjustment_amount"
            lSql &= " ,adjustment_apply_to"
            lSql &= " ,adjustment_description"
            lSql &= " ,expense_markup_by"
            lSql &= " ,expense_markup_amount"
            lSql &= " ,show_optional_report"
            lSql &= " ,flag_include_statement"
            lSql &= " ,flag_show_retainer"
            lSql &= ",invoice_report"
            lSql &= " ,invoice_message"
            lSql &= ",invoice_title"
            lSql &= ",flag_invoice_msg_top"
            lSql &= " ,tax_rate1"
            lSql &= " ,tax_rate2"
            lSql &= " ,unit_cost_size"
            lSql &= " ,unit_cost_rate"
            lSql &= " ,unit_cost_units"
            lSql &= " ,tax_method"
            lSql &= ",tax_rate_time"
            lSql &= " ,tax_rate_exp"
            lSql &= ",flag_invoice_time"
            lSql &= " ,flag_invoice_time_showrate"
            lSql &= " ,flag_invoice_exp"
            lSql &= " ,flag_invoice_time_showhrs"
            lSql &= " ,invoice_time_method"
            lSql &= ",invoice_exp_method"
            lSql &= " ,invoice_summarize_by"
            lSql &= " ,flag_invoice_exp_qtyrate"
            lSql &= ",flag_show_fee_calc"
            lSql &= ",invoice_balance_due"
            lSql &= " ,dsedpe_rate"
            lSql &= ",dsedpe_type"
            lSql &= ",poc_value"
            lSql &= ",poc_percent"
            lSql &= " ,poc_fees_clc"
            lSql &= ",invoice_output "
            lSql &= ",Flag_Show_Task "
            lSql &= ",Flag_Show_Detailed_Draft "
            lSql &= ",invoice_number "
            lSql &= ",billing_note "
            lSql &= ",flag_use_project_specific_inv_num"
            lSql &= ",flag_show_basic"
            lSql &= ", flag_show_additional )"

            lSql &= "SELECT "
            ' One billing settings row is copied per source row, with a new id.
            lSql &= "NEWID()  " ' project_bill_id
            lSql &= ",'" & lNewProjectGuid & "'" ' project_id
            lSql &= ",ol_client_id"
            lSql &= " ,charge_status"
            lSql &= " ,flag_compound_interest"
            lSql &= ",interest_rate"
            lSql &= ",interest_terms"
            ' The last invoice amount, date and number and the previous balance of the copy start
            ' empty. All other billing settings are copied.
            lSql &= ",NULL" ' last_invoice_amount
            lSql &= ",NULL" ' last_invoice_date
            lSql &= ",NULL" ' last_invoice_no
            lSql &= ",payment_terms"
            lSql &= ",NULL" ' previous_balance
            lSql &= ",project_balance_adjustment"
            lSql &= ",invoice_method"
            lSql &= " ,flag_cap"
            lSql &= ",hourly_cap_amount"
            lSql &= ",adjustment_type"
            lSql &= " ,adjustment_by"
            lSql &= ",adjustment_amount"
            lSql &= " ,adjustment_apply_to"
            lSql &= " ,adjustment_description"
            lSql &= " ,expense_markup_by"
            lSql &= " ,expense_markup_amount"
            lSql &= " ,show_optional_report"
            lSql &= " ,flag_include_statement"
            lSql &= " ,flag_show_retainer"
            lSql &= ",invoice_report"
            lSql &= " ,invoice_message"
            lSql &= ",invoice_title"
            lSql &= ",flag_invoice_msg_top"
            lSql &= " ,tax_rate1"
            lSql &= " ,tax_rate2"
            lSql &= " ,unit_cost_size"
            lSql &= " ,unit_cost_rate"
            lSql &= " ,unit_cost_units"
            lSql &= " ,tax_method"
            lSql &= ",tax_rate_time"
            lSql &= " ,tax_rate_exp"
            lSql &= ",flag_invoice_time"
            lSql &= " ,flag_invoice_time_showrate"
            lSql &= " ,flag_invoice_exp"
            lSql &= " ,flag_invoice_time_showhrs"
            lSql &= " ,invoice_time_method"
            lSql &= ",invoice_exp_method"
            lSql &= " ,invoice_summarize_by"
            lSql &= " ,flag_invoice_exp_qtyrate"
            lSql &= ",flag_show_fee_calc"
            lSql &= ",invoice_balance_due"
            lSql &= " ,dsedpe_rate"
            lSql &= ",dsedpe_type"
            lSql &= ",poc_value"
            lSql &= ",poc_percent"
            lSql &= " ,poc_fees_clc"
            lSql &= ",invoice_output "
            lSql &= ",Flag_Show_Task "
            lSql &= ",Flag_Show_Detailed_Draft "
            lSql &= ",invoice_number "
            lSql &= ",billing_note "
            lSql &= ",flag_use_project_specific_inv_num "
            lSql &= ",flag_show_basic "
            lSql &= ",flag_show_additional "
            lSql &= "FROM project_bill WHERE Project_Id='" & projectId & "';"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSql)

            'Now Documents

            lSql = "INSERT INTO document ("
            lSql &= "document_id "
            lSql &= ",create_date"
            lSql &= ",modify_date"
            lSql &= ",document_date"
            lSql &= ",pref_document_type_id"
            lSql &= ",pref_document_template_id"
            lSql &= ",description"
            lSql &= ",title"
            lSql &= ",record_type"
            lSql &= ",parent_id"
            lSql &= ",sort_order"
            lSql &= ",ol_client_id"
            lSql &= ",sequence_nr"
            lSql &= ",last_viewed_by_id"
            lSql &= ",source"
            lSql &= ",proposal_use_flag"
            lSql &= ",last_viewed_date"
            lSql &= ",default_contact_id"
            lSql &= ",clc_file_type_id"
            lSql &= ",clc_file_type"
            lSql &= ",created_by_id"
            lSql &= ",zip_password"
            lSql &= ",modified_by_id"
            lSql &= ",clc_project_number"
            lSql &= ",clc_project_name"
            lSql &= ",clc_contact_name"
            lSql &= ",thumbnail"
            lSql &= ",clc_project_id"
            lSql &= ",clc_file_ext"
            lSql &= ",clc_file_type_icon"
            lSql &= ",clc_file_size"
            lSql &= ",clc_project_name_full"
            lSql &= ",shuffle"
            lSql &= ",document_status"
            lSql &= ",doc_path"
            lSql &= ",is_folder"
            lSql &= ",is_link"
            lSql &= ",create_key"
            lSql &= ",file_name"
            lSql &= ",clc_file_type_icon_fullsize"
            lSql &= ",is_email"
            lSql &= ",use_v9filepath"
            lSql &= ",is_attachment"
            lSql &= ",clc_project_folder"
            lSql &= ",lock_status"
            lSql &= ",file_storage_structure"
            lSql &= ",flag_use"
            lSql &= ",temp_internal"
            lSql &= ",file_unc_path) "

            lSql &= "SELECT "
            ' Each copied document gets a new id. Its create, modify and document dates are the
            ' time of copying.
            lSql &= "NEWID()  " ' document_id
            lSql &= ",'" & Date.Now & "'" ' create_date
            lSql &= ",'" & Date.Now & "'" ' modify_date
            lSql &= ",'" & Date.Now & "'" ' document_date
            lSql &= ",pref_document_type_id"
            lSql &= ",pref_document_template_id"
            lSql &= ",description"
            lSql &= ",title"
            lSql &= ",record_type"
            ' parent_id still holds source document ids here. The loop further down rewrites it
            ' using the positional pairing of old and new documents.
            lSql &= ",parent_id"
            lSql &= ",sort_order"
            lSql &= ",document.ol_client_id"
            lSql &= ",sequence_nr"
            ' The last viewer and view date are cleared, and created and modified by are set to
            ' the session user.
            lSql &= ",NULL" ' last_viewed_by_id
            lSql &= ",source"
            lSql &= ",proposal_use_flag"
            lSql &= ",NULL" ' last_viewed_date
            lSql &= ",default_contact_id"
            lSql &= ",clc_file_type_id"
            lSql &= ",clc_file_type"
            lSql &= ",'" & HttpContext.Current.Session("gs_user_id") & "'" ' created_by_id
            lSql &= ",zip_password"
            lSql &= ",'" & HttpContext.Current.Session("gs_user_id") & "'" ' modified_by_id
            lSql &= ",clc_project_number"
            lSql &= ",clc_project_name"
            lSql &= ",clc_contact_name"
            lSql &= ",thumbnail"
            ' clc_project_id is set to the new project. The cleanup and the _dt_doc_1 query
            ' further down select the copied documents by it.
            lSql &= ",'" & lNewProjectGuid & "'" ' clc_project_id
            lSql &= ",clc_file_ext"
            lSql &= ",clc_file_type_icon"
            lSql &= ",clc_file_size"
            ' Reads the new project's number and name back from the row inserted earlier, giving
            ' for example P-008:Edit Project Name. The result is escaped again before it goes into
            ' the literal.
            lSql &= ",'" & gf_SqlText(gf_ExecuteQueryScalar("SELECT Project_Number + ':' + Project_Name FROM Project WHERE Project_Id='" & lNewProjectGuid & "';", HttpContext.Current.Session("cnGlobal"))) & "'" ' clc_project_name_full
            lSql &= ",shuffle"
            lSql &= ",document_status"
            lSql &= ",doc_path"
            lSql &= ",is_folder"
            lSql &= ",is_link"
            lSql &= ",create_key"
            lSql &= ",file_name"
            lSql &= ",clc_file_type_icon_fullsize"
            lSql &= ",is_email"
            lSql &= ",use_v9filepath"
            lSql &= ",is_attachment"
            lSql &= ",clc_project_folder"
            lSql &= ",lock_status"
            lSql &= ",file_storage_structure"
            lSql &= ",flag_use"
            lSql &= ",temp_internal"
            ' The path is rewritten the same way as the project's folder, so copied folders point
            ' below the new number.
            lSql &= ",REPLACE(file_unc_path,'" & lOldProjNum & "','" & lNewProjNumSql & "') " ' file_unc_path
            ' Source documents are chosen through their document_project links to the source
            ' project.
            lSql &= "FROM document INNER JOIN document_project ON document.document_id=document_project.document_id WHERE Project_Id='" & projectId & "';"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSql)

            'Insert into document_project

            lSql = "INSERT INTO document_project ("
            lSql &= "document_project_id "
            lSql &= ",document_id"
            lSql &= ",project_id"
            lSql &= ",ol_client_id) "

            lSql &= "SELECT "
            lSql &= "NEWID() " ' document_project_id
            lSql &= ",document_id"
            lSql &= ",'" & lNewProjectGuid & "'" ' project_id
            lSql &= ",ol_client_id " ' ol_client_id
            ' The copied links still carry the source document ids. The loop below moves them onto
            ' the new documents.
            lSql &= "FROM document_project WHERE Project_Id='" & projectId & "';"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSql)

            Dim _dt_doc_prj As New DataTable
            Dim _dt_doc As New DataTable
            Dim _dt_doc_1 As New DataTable
            Dim _dt_doc_prj_folder As New DataTable

            ' _dt_doc and _dt_doc_1 list the source and copied documents under the same ORDER BY
            ' parent_id, sort_order. Both columns were copied unchanged, so row j of one is taken
            ' as the copy of row j of the other. The loops below rely on that pairing by index.
            _dt_doc_prj = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), "SELECT document_project_id,document_id,project_id FROM document_Project WHERE Project_Id='" & lNewProjectGuid & "';")
            _dt_doc = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), "SELECT document_id,clc_Project_Id FROM document WHERE clc_Project_Id='" & projectId & "' ORDER BY  parent_id asc,sort_order asc;")
            _dt_doc_1 = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), "SELECT document_id,clc_Project_Id FROM document WHERE clc_Project_Id='" & lNewProjectGuid & "' ORDER BY  parent_id asc,sort_order asc;")

            ' For each link of the new project, finds its old document in _dt_doc and moves the
            ' link to the document at the same index in _dt_doc_1. Exit For stops at the first
            ' match.
            For i As Integer = 0 To _dt_doc_prj.Rows.Count - 1
                For j As Integer = 0 To _dt_doc.Rows.Count - 1
                    If _dt_doc_prj.Rows(i)("document_id").ToString = _dt_doc.Rows(j)("document_id").ToString Then
                        lSql = "UPDATE document_project "
                        lSql &= "SET document_id='" & _dt_doc_1.Rows(j).Item(0).ToString & "' "
                        lSql &= "WHERE document_project_id='" & _dt_doc_prj.Rows(i)("document_project_id").ToString & "';"
                        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSql)
                        Exit For
                    End If
                Next
            Next

            ' Reads the copied documents through the new links, which by now point at the new
            ' documents.
            _dt_doc_prj_folder = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), "SELECT document.document_id,parent_id,file_unc_path,file_name,is_folder FROM document INNER JOIN document_project ON document.document_id=document_project.document_id  WHERE Project_Id='" & lNewProjectGuid & "';")
            For i As Integer = 0 To _dt_doc_prj_folder.Rows.Count - 1
                Dim pDocPath As String = ""
                Dim pRootDocPath As String = ""
                Try
                    ' Forward slashes are turned into backslashes so the path splits into the same
                    ' segments whichever separator was stored.
                    pRootDocPath = _dt_doc_prj_folder.Rows(i)("file_unc_path").ToString
                    pRootDocPath = pRootDocPath.Replace("/", "\")


                    ' The & "" turns a NULL is_folder into an empty string, so only the exact text
                    ' 1 creates directories.
                    If _dt_doc_prj_folder.Rows(i)("is_folder") & "" = "1" Then
                        ' Builds the path one segment at a time, skips segment 0, and creates each
                        ' level that is missing. For \\srv\docs\P-008 the segments are "", "",
                        ' srv, docs and P-008, giving \, \\srv, \\srv\docs and \\srv\docs\P-008. A
                        ' failure at one level is ignored and the next level is still tried.
                        For count As Integer = 0 To pRootDocPath.Split("\"c).Length - 1
                            If count <> 0 Then
                                pDocPath += "\" & pRootDocPath.Split("\"c)(count)
                                Try
                                    If Not System.IO.Directory.Exists(pDocPath) Then
                                        MkDir(pDocPath)
                                    End If
                                Catch ex As Exception

                                End Try
                            End If
                        Next
                    End If
                Catch ex As Exception
                End Try
                ' Rewrites a copied document's parent_id to the new document at the index where
                ' the old parent sits in _dt_doc. A parent outside the source list keeps its old
                ' id.
                If _dt_doc_prj_folder.Rows(i)("parent_id") IsNot DBNull.Value AndAlso _dt_doc_prj_folder.Rows(i)("parent_id").ToString <> "" Then
                    For j As Integer = 0 To _dt_doc.Rows.Count - 1
                        If _dt_doc_prj_folder.Rows(i)("parent_id").ToString = _dt_doc.Rows(j)("document_id").ToString Then
                            lSql = "UPDATE document "
                            lSql &= "SET parent_id='" & _dt_doc_1.Rows(j).Item(0).ToString & "' "
                            lSql &= "WHERE document_id='" & _dt_doc_prj_folder.Rows(i)("document_id").ToString & "';"
                            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSql)
                            Exit For
                        End If
                    Next
                End If

            Next
            ' Only folders survive the copy. Links to non-folder documents are removed first,
            ' while those documents still exist for the subquery to find, and then the documents
            ' themselves.
            lSql = "DELETE FROM document_project WHERE document_id IN (SELECT document_id FROM document WHERE ISNULL(is_folder,0) <> 1) AND project_id='" & lNewProjectGuid & "';"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSql)
            lSql = "DELETE FROM document WHERE clc_Project_Id='" & lNewProjectGuid & "' AND ISNULL(is_folder,0) <> 1;"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSql)
            'Insert into project_misc

            lSql = "INSERT INTO project_misc ("
            lSql &= " project_misc_id "
            lSql &= "  ,project_id"
            lSql &= " ,ol_client_id"
            lSql &= "    ,sitework_unit"
            lSql &= " ,construction_unit,start_date) "

            lSql &= "SELECT "
            ' A new project_misc row per source row, with start_date set to the time of copying.
            lSql &= "NEWID() "
            lSql &= ",'" & lNewProjectGuid & "'" ' project_id
            lSql &= " ,ol_client_id"
            lSql &= "    ,sitework_unit"
            lSql &= " ,construction_unit, '" & Date.Now & "' "
            lSql &= "FROM project_misc WHERE Project_Id='" & projectId & "';"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSql)


            'Insert into project_custom_field

            lSql = "INSERT INTO project_custom_field ("
            lSql &= " project_id"
            lSql &= ",pref_project_custom_field_id"
            lSql &= ",ol_client_id"
            lSql &= " ,field_value"
            lSql &= " ,sort_order) "

            lSql &= "SELECT "
            ' Custom field values are copied unchanged, and the insert supplies no id column.
            lSql &= "'" & lNewProjectGuid & "'" ' project_id
            lSql &= ",pref_project_custom_field_id"
            lSql &= ",ol_client_id"
            lSql &= " ,field_value"
            lSql &= " ,sort_order "
            lSql &= "FROM project_custom_field WHERE Project_Id='" & projectId & "';"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSql)

            ' A template copy is not opened, so the session's current project, the preferences
            ' counter and the response stay untouched.
            If pIsTemplateDupe = False Then
                lp_OpenNewProject(lNewProjectGuid, pNewProjectNumber, "../Project/ProjectDetailView.aspx?page=Project")
            End If

        Catch ex As Exception

        End Try

    End Function
    ''' <summary>
    ''' Makes a new active project with the next project number of the preferences (the number
    ''' AOAjax NEWPROJECTNUMBER offers), gives it its billing defaults and opens it on its Details tab,
    ''' where the user types its number, name and client.
    ''' </summary>
    Public Shared Sub gp_AddNewProject()
        Dim objProject As New Project
        Dim oNative As New SQLNative
        ' The session's gs_ol_client selects the preferences row, and the same value is stored on
        ' the project below.
        oNative.AddParameter("@ol_client_id", SqlDbType.Int, CInt(HttpContext.Current.Session("gs_ol_client")))
        ' The & "" turns a missing preferences row or NULL number into an empty string.
        ' lp_OpenNewProject then leaves the preferences alone, because an empty number never
        ' matches.
        objProject.project_number = oNative.ExecuteScalar("SELECT project_number FROM preferences WHERE ol_client_id = @ol_client_id") & ""
        objProject.project_id = Guid.NewGuid
        objProject.status = "Active"
        objProject.ol_client_id = CShort(HttpContext.Current.Session("gs_ol_client"))
        objProject.create_date = Date.Now
        objProject.modify_date = Date.Now
        objProject.created_by_id = Guid.Parse(HttpContext.Current.Session("gs_user_id").ToString)
        objProject.modified_by_id = objProject.created_by_id
        ' Insert_project returns False on any exception. In that case nothing else happens: no
        ' invoice defaults, no counter change, no redirect.
        If objProject.Insert_project() = False Then Exit Sub
        ProjectAddNewProject.Add_Project_InvoiceDefaults(objProject.project_id, "", objProject.ol_client_id)
        ' The number passed is the one just read from preferences, and the new row has neither
        ' flag_rfp nor flag_internal set. lp_OpenNewProject therefore moves
        ' preferences.project_number on to the following number.
        lp_OpenNewProject(objProject.project_id.ToString, objProject.project_number, "../Project/ProjectDetailView.aspx?page=Project&_setTab=ProjectDetails")
    End Sub

    ''' <summary>
    ''' A new project took pNewProjectNumber: the preferences' next project (or RFP) number moves on
    ''' when it was that one, and the project becomes the session's project, opened at pUrl.
    ''' </summary>
    Private Shared Sub lp_OpenNewProject(ByVal lNewProjectGuid As String, ByVal pNewProjectNumber As String, ByVal pUrl As String)
        Dim lSql As String
        ' ISNULL makes a project without flag_rfp count as a normal project; any non-zero value
        ' selects the rfp_number counter.
        Dim isProjectRFP As Integer = CInt(gf_ExecuteQueryScalar("SELECT ISNULL(flag_rfp,0) FROM Project WHERE Project_ID='" & lNewProjectGuid & "';", HttpContext.Current.Session("cnGlobal")))
        If isProjectRFP = 0 Then
            lSql = "SELECT project_number FROM preferences WHERE ol_client_id='" & HttpContext.Current.Session("gs_ol_client") & "';"
        Else
            lSql = "SELECT rfp_number as project_number FROM preferences WHERE ol_client_id='" & HttpContext.Current.Session("gs_ol_client") & "';"
        End If

        Dim lNextProjNum As String = String.Empty

        Dim isProjectInternal As String = String.Empty
        ' The scalar is kept as text, and only the exact text 1 marks an internal project.
        isProjectInternal = gf_ExecuteQueryScalar("SELECT ISNULL(flag_internal,0) FROM Project WHERE Project_ID='" & lNewProjectGuid & "';", HttpContext.Current.Session("cnGlobal"))

        ' The counter only moves when the new project took the counter's current value. A number
        ' typed by the user or an internal project leaves it unchanged.
        If pNewProjectNumber <> "" AndAlso gf_ExecuteQueryScalar(lSql, HttpContext.Current.Session("cnGlobal")) = pNewProjectNumber AndAlso Not isProjectInternal = "1" Then
            Dim tempProjectNumber As String = pNewProjectNumber
            Dim lDelimiter As String = Nothing
            ' The first delimiter found, checked in the order space, hyphen, dot, decides where
            ' the number part starts. A number with a space is therefore split at its last space,
            ' even if it also contains hyphens.
            If tempProjectNumber.Contains(" ") Then
                lDelimiter = " "
            ElseIf tempProjectNumber.Contains("-") Then
                lDelimiter = "-"
            ElseIf tempProjectNumber.Contains(".") Then
                lDelimiter = "."
            End If

            ' A Nothing delimiter passes the = "" test, because VB compares Nothing equal to an
            ' empty string. Example: 1042 becomes 1043. CInt drops leading zeros, so 0099 becomes
            ' 100.
            If (lDelimiter = "") And IsNumeric(tempProjectNumber) Then
                tempProjectNumber = CInt(tempProjectNumber) + 1
            Else


                ' with no delimiter the number part is the digits at the end, e.g. "AB123" gives "AB124"
                Dim lDelimIndex As Int16 = If(lDelimiter Is Nothing, tempProjectNumber.TrimEnd("0123456789".ToCharArray).Length - 1, tempProjectNumber.LastIndexOf(lDelimiter))
                ' Example with a delimiter: for P-007, LastIndexOf gives 1, so the prefix is P-.
                ' Without a delimiter, AB09 gives index 1 and prefix AB.
                Dim lProjNumStart As String = Left(tempProjectNumber, lDelimIndex + 1)

                ' The rest after the delimiter, or the trailing digits, is the part to increment:
                ' 007 for P-007 and 09 for AB09.
                Dim lProjNumLastPart As String = Right(tempProjectNumber, tempProjectNumber.Length - 1 - lDelimIndex)
                ' The String 007 converts to 7 in this addition, so lNum is 8. A last part that is
                ' not numeric throws here.
                Dim lNum As Integer = lProjNumLastPart + 1
                Dim lcount As Integer
                ' Str puts a leading space before a positive number, so the loop adds as many
                ' zeros as the old part has more characters than the new number, keeping the
                ' width. For 007 → 8, Str(8) is " 8" and the loop runs twice, giving P-008. For
                ' 099 → 100 it never runs, giving P-100; a number that outgrows the width just
                ' gets longer.
                For lcount = 0 To lProjNumLastPart.Length - (Str(lNum)).Length
                    lProjNumStart += "0"
                Next
                tempProjectNumber = lProjNumStart & Convert.ToString(lNum)
            End If
            ' The write goes back to the same counter that was compared, with the new value
            ' escaped.
            If isProjectRFP = 0 Then
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), "UPDATE preferences SET project_number='" & gf_SqlText(tempProjectNumber) & "' WHERE ol_client_id='" & HttpContext.Current.Session("gs_ol_client") & "';")
            Else
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), "UPDATE preferences SET rfp_number='" & gf_SqlText(tempProjectNumber) & "' WHERE ol_client_id='" & HttpContext.Current.Session("gs_ol_client") & "';")
            End If
        End If

        ' The new project becomes the session's current project, and pagename add_new records how
        ' it was reached.
        HttpContext.Current.Session("pid") = lNewProjectGuid
        HttpContext.Current.Session("pnum") = pNewProjectNumber
        ' pname is read from the database, so a copy shows the placeholder name set by
        ' gf_DuplicateProject.
        HttpContext.Current.Session("pname") = gf_ExecuteQueryScalar("SELECT Project_Name FROM Project WHERE Project_Id='" & lNewProjectGuid & "';", HttpContext.Current.Session("cnGlobal"))
        HttpContext.Current.Session("pagename") = "add_new"

        ' Passing False means Redirect does not end the response. The caller keeps running after
        ' this returns, and the browser follows pUrl once the request finishes.
        HttpContext.Current.Response.Redirect(pUrl, False)
    End Sub

    ''' <summary>
    ''' Returns True when flag_slip_approval holds anything but 0; NULL counts as 0 through ISNULL.
    ''' </summary>
    Public Shared Function gf_IsProjectSlipsRequiredApproval(ByVal projectId As Guid) As Boolean
        Using _con As New SqlClient.SqlConnection(New SQLNative().ConnectionString)
            If _con.State <> ConnectionState.Open Then _con.Open()
            Dim _cmd As New SqlClient.SqlCommand
            _cmd = _con.CreateCommand
            With _cmd
                .CommandText = "SELECT  isnull(flag_slip_approval,0) FROM project WHERE project_id=@project_id"
                .CommandType = CommandType.Text

                ' add parameters
                .Parameters.Clear()
                Dim pparam = .Parameters.Add(New SqlClient.SqlParameter("@project_id", SqlDbType.UniqueIdentifier))
                pparam.Value = projectId
                ' ExecuteScalar returns Nothing for a missing project, and VB compares Nothing
                ' equal to 0, so that case also gives False.
                Return If(.ExecuteScalar = 0, False, True)
            End With
        End Using
    End Function

    ''' <summary>
    ''' Inserts this object as a new project row. The properties that are set are copied into a
    ''' fresh DataRow, and the builder's INSERT writes it through Session("cnGlobal"), which must
    ''' hold a SqlConnection. Any exception returns False with no detail kept. Nothing here creates
    ''' project_id, so the caller sets it, as gp_AddNewProject does.
    ''' </summary>
    Public Function Insert_project() As Boolean
        Try
            ' WHERE 1=2 returns no rows but gives the DataSet the table's columns, which NewRow
            ' and the command builder need.
            _da_project = New SqlClient.SqlDataAdapter("SELECT * FROM project WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
            _ds_project = New DataSet
            _da_project.Fill(_ds_project)
            _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_project)

            ' Columns whose property is unset stay DBNull in the new row.
            Dim lRowNew As DataRow = _ds_project.Tables(0).NewRow
            lRowNew.BeginEdit()
            If project_name Is Nothing = False Then lRowNew("project_name") = project_name
            If project_leader_id <> Guid.Empty Then lRowNew("project_leader_id") = project_leader_id
            If contact_id <> Guid.Empty Then lRowNew("contact_id") = contact_id
            If status Is Nothing = False Then lRowNew("status") = status
            If project_number Is Nothing = False Then lRowNew("project_number") = project_number
            If project_id <> Guid.Empty Then lRowNew("project_id") = project_id
            If ol_client_id.HasValue Then lRowNew("ol_client_id") = ol_client_id
            If color Is Nothing = False Then lRowNew("color") = color
            ' create_date <> Nothing compares with Date's default value, so a date left unset is
            ' skipped rather than written.
            If create_date <> Nothing Then lRowNew("create_date") = create_date
            If modify_date <> Nothing Then lRowNew("modify_date") = modify_date
            If flag_internal.HasValue Then lRowNew("flag_internal") = flag_internal
            If originator_id <> Guid.Empty Then lRowNew("originator_id") = originator_id
            If principle_id <> Guid.Empty Then lRowNew("principle_id") = principle_id
            If flag_published.HasValue Then lRowNew("flag_published") = flag_published
            If flag_rfp.HasValue Then lRowNew("flag_rfp") = flag_rfp
            If flag_selected_project.HasValue Then lRowNew("flag_selected_project") = flag_selected_project
            If flag_slip_approval.HasValue Then lRowNew("flag_slip_approval") = flag_slip_approval
            If sequence_nr.HasValue Then lRowNew("sequence_nr") = sequence_nr
            If clc_category Is Nothing = False Then lRowNew("clc_category") = clc_category
            If flag_billable.HasValue Then lRowNew("flag_billable") = flag_billable
            If created_by_id <> Guid.Empty Then lRowNew("created_by_id") = created_by_id
            If modified_by_id <> Guid.Empty Then lRowNew("modified_by_id") = modified_by_id
            If project_type_id <> Guid.Empty Then lRowNew("project_type_id") = project_type_id
            If clc_contact_name Is Nothing = False Then lRowNew("clc_contact_name") = clc_contact_name
            If clc_project_leader_name Is Nothing = False Then lRowNew("clc_project_leader_name") = clc_project_leader_name
            If clc_project_type_name Is Nothing = False Then lRowNew("clc_project_type_name") = clc_project_type_name
            If clc_project_principle_name Is Nothing = False Then lRowNew("clc_project_principle_name") = clc_project_principle_name
            If clc_project_name_full Is Nothing = False Then lRowNew("clc_project_name_full") = clc_project_name_full
            If flag_use_tasks_for_time.HasValue Then lRowNew("flag_use_tasks_for_time") = flag_use_tasks_for_time
            If flag_inherit_job_code_phases.HasValue Then lRowNew("flag_inherit_job_code_phases") = flag_inherit_job_code_phases
            If flag_set_budget_by_percent Is Nothing = False Then lRowNew("flag_set_budget_by_percent") = flag_set_budget_by_percent
            If user_total_budget_fees.HasValue Then lRowNew("user_total_budget_fees") = user_total_budget_fees
            If flag_set_rate.HasValue Then lRowNew("flag_set_rate") = flag_set_rate
            If folder Is Nothing = False Then lRowNew("folder") = folder
            If clc_slip_status_icon Is Nothing = False Then lRowNew("clc_slip_status_icon") = clc_slip_status_icon
            If flag_slips_unbilled.HasValue Then lRowNew("flag_slips_unbilled") = flag_slips_unbilled
            If flag_slips_unapproved.HasValue Then lRowNew("flag_slips_unapproved") = flag_slips_unapproved
            If flag_slips_onhold.HasValue Then lRowNew("flag_slips_onhold") = flag_slips_onhold
            If clc_inv_mthd Is Nothing = False Then lRowNew("clc_inv_mthd") = clc_inv_mthd
            If flag_slips_incomplete.HasValue Then lRowNew("flag_slips_incomplete") = flag_slips_incomplete
            If quickview_type Is Nothing = False Then lRowNew("quickview_type") = quickview_type
            If quickview_services Is Nothing = False Then lRowNew("quickview_services") = quickview_services
            If department Is Nothing = False Then lRowNew("department") = department
            If project_type_display Is Nothing = False Then lRowNew("project_type_display") = project_type_display
            If clc_code_t_act_fees.HasValue Then lRowNew("clc_code_t_act_fees") = clc_code_t_act_fees
            If clc_code_t_act_hrs.HasValue Then lRowNew("clc_code_t_act_hrs") = clc_code_t_act_hrs
            If clc_code_t_act_fees_add.HasValue Then lRowNew("clc_code_t_act_fees_add") = clc_code_t_act_fees_add
            If clc_code_t_act_hrs_add.HasValue Then lRowNew("clc_code_t_act_hrs_add") = clc_code_t_act_hrs_add
            If clc_code_t_act_prcntg.HasValue Then lRowNew("clc_code_t_act_prcntg") = clc_code_t_act_prcntg
            If clc_code_t_act_prcntg_add.HasValue Then lRowNew("clc_code_t_act_prcntg_add") = clc_code_t_act_prcntg_add
            If clc_code_t_act_rate.HasValue Then lRowNew("clc_code_t_act_rate") = clc_code_t_act_rate
            If clc_code_tot_act_rate_add.HasValue Then lRowNew("clc_code_tot_act_rate_add") = clc_code_tot_act_rate_add
            If clc_code_t_bgt_fees_fix.HasValue Then lRowNew("clc_code_t_bgt_fees_fix") = clc_code_t_bgt_fees_fix
            If clc_code_t_bdgt_hrs.HasValue Then lRowNew("clc_code_t_bdgt_hrs") = clc_code_t_bdgt_hrs
            If clc_code_t_bdgt_fees_fix_add.HasValue Then lRowNew("clc_code_t_bdgt_fees_fix_add") = clc_code_t_bdgt_fees_fix_add
            If clc_code_t_bdgt_hrs_add.HasValue Then lRowNew("clc_code_t_bdgt_hrs_add") = clc_code_t_bdgt_hrs_add
            If clc_code_t_bgt_rate.HasValue Then lRowNew("clc_code_t_bgt_rate") = clc_code_t_bgt_rate
            If clc_code_t_bdgt_rate_add.HasValue Then lRowNew("clc_code_t_bdgt_rate_add") = clc_code_t_bdgt_rate_add
            If clc_code_t_inv_fees.HasValue Then lRowNew("clc_code_t_inv_fees") = clc_code_t_inv_fees
            If clc_code_t_inv_hrs.HasValue Then lRowNew("clc_code_t_inv_hrs") = clc_code_t_inv_hrs
            If clc_code_t_inv_fees_add.HasValue Then lRowNew("clc_code_t_inv_fees_add") = clc_code_t_inv_fees_add
            If clc_code_t_inv_hrs_add.HasValue Then lRowNew("clc_code_t_inv_hrs_add") = clc_code_t_inv_hrs_add
            If clc_code_t_inv_prcnt.HasValue Then lRowNew("clc_code_t_inv_prcnt") = clc_code_t_inv_prcnt
            If clc_code_t_inv_prcnt_add.HasValue Then lRowNew("clc_code_t_inv_prcnt_add") = clc_code_t_inv_prcnt_add
            If clc_code_t_inv_remng.HasValue Then lRowNew("clc_code_t_inv_remng") = clc_code_t_inv_remng
            If clc_code_t_inv_remng_add.HasValue Then lRowNew("clc_code_t_inv_remng_add") = clc_code_t_inv_remng_add
            If clc_flag_draft_invoice_exists.HasValue Then lRowNew("clc_flag_draft_invoice_exists") = clc_flag_draft_invoice_exists
            If clc_inv_t_bill_fees.HasValue Then lRowNew("clc_inv_t_bill_fees") = clc_inv_t_bill_fees
            If clc_inv_t_bill_prcnt.HasValue Then lRowNew("clc_inv_t_bill_prcnt") = clc_inv_t_bill_prcnt
            If clc_phase_t_act_fees.HasValue Then lRowNew("clc_phase_t_act_fees") = clc_phase_t_act_fees
            If clc_phase_t_act_hrs.HasValue Then lRowNew("clc_phase_t_act_hrs") = clc_phase_t_act_hrs
            If clc_phase_t_act_prcnt.HasValue Then lRowNew("clc_phase_t_act_prcnt") = clc_phase_t_act_prcnt
            If clc_phase_t_act_rate.HasValue Then lRowNew("clc_phase_t_act_rate") = clc_phase_t_act_rate
            If clc_t_prcnt_phase_compl.HasValue Then lRowNew("clc_t_prcnt_phase_compl") = clc_t_prcnt_phase_compl
            If clc_phase_t_bgt_fees_fix.HasValue Then lRowNew("clc_phase_t_bgt_fees_fix") = clc_phase_t_bgt_fees_fix
            If clc_phase_t_bgt_fees_hrly.HasValue Then lRowNew("clc_phase_t_bgt_fees_hrly") = clc_phase_t_bgt_fees_hrly
            If clc_phase_t_bgt_fees_t.HasValue Then lRowNew("clc_phase_t_bgt_fees_t") = clc_phase_t_bgt_fees_t
            If clc_phase_t_bgt_hrs.HasValue Then lRowNew("clc_phase_t_bgt_hrs") = clc_phase_t_bgt_hrs
            If clc_phase_t_bgt_prcnt.HasValue Then lRowNew("clc_phase_t_bgt_prcnt") = clc_phase_t_bgt_prcnt
            If clc_phase_t_bdgt_rate.HasValue Then lRowNew("clc_phase_t_bdgt_rate") = clc_phase_t_bdgt_rate
            If clc_phase_t_inv_fees_fix.HasValue Then lRowNew("clc_phase_t_inv_fees_fix") = clc_phase_t_inv_fees_fix
            If clc_phase_t_inv_fees_hrly.HasValue Then lRowNew("clc_phase_t_inv_fees_hrly") = clc_phase_t_inv_fees_hrly
            If clc_phase_t_inv_fees_remng.HasValue Then lRowNew("clc_phase_t_inv_fees_remng") = clc_phase_t_inv_fees_remng
            If clc_phase_t_inv_fees_remng_fix.HasValue Then lRowNew("clc_phase_t_inv_fees_remng_fix") = clc_phase_t_inv_fees_remng_fix
            If clc_phase_t_inv_fees_t.HasValue Then lRowNew("clc_phase_t_inv_fees_t") = clc_phase_t_inv_fees_t
            If clc_phase_t_inv_prcnt.HasValue Then lRowNew("clc_phase_t_inv_prcnt") = clc_phase_t_inv_prcnt
            If clc_project_retainer_balance.HasValue Then lRowNew("clc_project_retainer_balance") = clc_project_retainer_balance
            If clc_t_cost.HasValue Then lRowNew("clc_t_cost") = clc_t_cost
            If clc_t_invoiced.HasValue Then lRowNew("clc_t_invoiced") = clc_t_invoiced
            If clc_t_net.HasValue Then lRowNew("clc_t_net") = clc_t_net
            If clc_t_profit_accrued.HasValue Then lRowNew("clc_t_profit_accrued") = clc_t_profit_accrued
            If clc_t_profit_cash.HasValue Then lRowNew("clc_t_profit_cash") = clc_t_profit_cash
            If clc_t_profitability.HasValue Then lRowNew("clc_t_profitability") = clc_t_profitability
            If clc_last_inv_amnt.HasValue Then lRowNew("clc_last_inv_amnt") = clc_last_inv_amnt
            If clc_last_inv_date <> Nothing Then lRowNew("clc_last_inv_date") = clc_last_inv_date
            If clc_t_paid.HasValue Then lRowNew("clc_t_paid") = clc_t_paid
            If clc_t_project_balance.HasValue Then lRowNew("clc_t_project_balance") = clc_t_project_balance
            If clc_phase_t_act_fees_cap.HasValue Then lRowNew("clc_phase_t_act_fees_cap") = clc_phase_t_act_fees_cap
            If clc_phase_t_act_hrs_cap.HasValue Then lRowNew("clc_phase_t_act_hrs_cap") = clc_phase_t_act_hrs_cap
            If clc_phase_t_act_prcnt_cap.HasValue Then lRowNew("clc_phase_t_act_prcnt_cap") = clc_phase_t_act_prcnt_cap
            If clc_phase_t_act_rate_cap.HasValue Then lRowNew("clc_phase_t_act_rate_cap") = clc_phase_t_act_rate_cap
            If qb_job_name Is Nothing = False Then lRowNew("qb_job_name") = qb_job_name
            If project_folder_path Is Nothing = False Then lRowNew("project_folder_path") = project_folder_path
            If clc_phase_t_bdgt_prcnt_fix.HasValue Then lRowNew("clc_phase_t_bdgt_prcnt_fix") = clc_phase_t_bdgt_prcnt_fix
            If clc_t_credit.HasValue Then lRowNew("clc_t_credit") = clc_t_credit
            If clc_phase_t_act_prcnt_t.HasValue Then lRowNew("clc_phase_t_act_prcnt_t") = clc_phase_t_act_prcnt_t
            If clc_phase_t_act_hrs_t.HasValue Then lRowNew("clc_phase_t_act_hrs_t") = clc_phase_t_act_hrs_t
            If clc_phase_t_act_rate_t.HasValue Then lRowNew("clc_phase_t_act_rate_t") = clc_phase_t_act_rate_t
            If clc_phase_t_act_fees_t.HasValue Then lRowNew("clc_phase_t_act_fees_t") = clc_phase_t_act_fees_t
            If clc_phase_t_exps.HasValue Then lRowNew("clc_phase_t_exps") = clc_phase_t_exps
            If qblinkid Is Nothing = False Then lRowNew("qblinkid") = qblinkid
            If clc_phase_t_inv_prcnt_fix.HasValue Then lRowNew("clc_phase_t_inv_prcnt_fix") = clc_phase_t_inv_prcnt_fix
            If invoice_output.HasValue Then lRowNew("invoice_output") = invoice_output
            lRowNew.EndEdit()
            _ds_project.Tables(0).Rows.Add(lRowNew)
            ' Update sees one Added row and runs the builder's INSERT for it. Fill and Update open
            ' and close a closed connection themselves.
            _da_project.Update(_ds_project)
            Return True
        Catch
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Loads project p_id, overwrites the columns whose properties are set, and saves through the
    ''' builder's UPDATE. It returns False only when no such row exists; other failures throw to the
    ''' caller. isRequestFromProject lets an empty project_leader_id, originator_id or principle_id
    ''' clear its column, which otherwise cannot be set to NULL here.
    ''' </summary>
    Public Function Update_project(ByVal p_id As Guid, Optional ByVal isRequestFromProject As Boolean = False) As Boolean
        ' The id comes from a Guid, so it is embedded as a literal; the SELECT returns at most the
        ' one row to modify.
        _da_project = New SqlClient.SqlDataAdapter("SELECT * FROM project WHERE project_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        _ds_project = New DataSet
        _da_project.Fill(_ds_project)
        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_project)

        ' Nothing is changed when the id matches no row.
        If _ds_project.Tables(0).Rows.Count = 0 Then Return False

        Dim lRowModify As DataRow = _ds_project.Tables(0).Rows(0)
        lRowModify.BeginEdit()
        If project_name Is Nothing = False Then lRowModify("project_name") = project_name
        If project_leader_id <> Guid.Empty Then
            lRowModify("project_leader_id") = project_leader_id
        ElseIf isRequestFromProject Then
            lRowModify("project_leader_id") = DBNull.Value

        End If
        If contact_id <> Guid.Empty Then lRowModify("contact_id") = contact_id
        If status Is Nothing = False Then lRowModify("status") = status
        If project_number Is Nothing = False Then lRowModify("project_number") = project_number
        If project_id <> Guid.Empty Then lRowModify("project_id") = project_id
        If ol_client_id.HasValue Then lRowModify("ol_client_id") = ol_client_id
        If color Is Nothing = False Then lRowModify("color") = color
        If create_date <> Nothing Then lRowModify("create_date") = create_date
        ' modify_date is always the time of this save, whatever the property holds.
        lRowModify("modify_date") = Date.Now()
        If flag_internal.HasValue Then lRowModify("flag_internal") = flag_internal
        If originator_id <> Guid.Empty Then
            lRowModify("originator_id") = originator_id
        ElseIf isRequestFromProject Then
            lRowModify("originator_id") = DBNull.Value

        End If
        If principle_id <> Guid.Empty Then
            lRowModify("principle_id") = principle_id
        ElseIf isRequestFromProject Then
            lRowModify("principle_id") = DBNull.Value
        End If
        If flag_published.HasValue Then lRowModify("flag_published") = flag_published
        If flag_rfp.HasValue Then lRowModify("flag_rfp") = flag_rfp
        If flag_selected_project.HasValue Then lRowModify("flag_selected_project") = flag_selected_project
        If flag_slip_approval.HasValue Then lRowModify("flag_slip_approval") = flag_slip_approval
        If sequence_nr.HasValue Then lRowModify("sequence_nr") = sequence_nr
        If clc_category Is Nothing = False Then lRowModify("clc_category") = clc_category
        If flag_billable.HasValue Then lRowModify("flag_billable") = flag_billable
        If created_by_id <> Guid.Empty Then lRowModify("created_by_id") = created_by_id
        If modified_by_id <> Guid.Empty Then lRowModify("modified_by_id") = modified_by_id
        If project_type_id <> Guid.Empty Then lRowModify("project_type_id") = project_type_id
        If clc_contact_name Is Nothing = False Then lRowModify("clc_contact_name") = clc_contact_name
        If clc_project_leader_name Is Nothing = False Then lRowModify("clc_project_leader_name") = clc_project_leader_name
        If clc_project_type_name Is Nothing = False Then lRowModify("clc_project_type_name") = clc_project_type_name
        If clc_project_principle_name Is Nothing = False Then lRowModify("clc_project_principle_name") = clc_project_principle_name
        If clc_project_name_full Is Nothing = False Then lRowModify("clc_project_name_full") = clc_project_name_full
        If flag_use_tasks_for_time.HasValue Then lRowModify("flag_use_tasks_for_time") = flag_use_tasks_for_time
        If flag_inherit_job_code_phases.HasValue Then lRowModify("flag_inherit_job_code_phases") = flag_inherit_job_code_phases
        If flag_set_budget_by_percent Is Nothing = False Then lRowModify("flag_set_budget_by_percent") = flag_set_budget_by_percent
        If user_total_budget_fees.HasValue Then lRowModify("user_total_budget_fees") = user_total_budget_fees
        If flag_set_rate.HasValue Then lRowModify("flag_set_rate") = flag_set_rate
        If folder Is Nothing = False Then lRowModify("folder") = folder
        If clc_slip_status_icon Is Nothing = False Then lRowModify("clc_slip_status_icon") = clc_slip_status_icon
        If flag_slips_unbilled.HasValue Then lRowModify("flag_slips_unbilled") = flag_slips_unbilled
        If flag_slips_unapproved.HasValue Then lRowModify("flag_slips_unapproved") = flag_slips_unapproved
        If flag_slips_onhold.HasValue Then lRowModify("flag_slips_onhold") = flag_slips_onhold
        If clc_inv_mthd Is Nothing = False Then lRowModify("clc_inv_mthd") = clc_inv_mthd
        If flag_slips_incomplete.HasValue Then lRowModify("flag_slips_incomplete") = flag_slips_incomplete
        If quickview_type Is Nothing = False Then lRowModify("quickview_type") = quickview_type
        If quickview_services Is Nothing = False Then lRowModify("quickview_services") = quickview_services
        If department Is Nothing = False Then lRowModify("department") = department
        If project_type_display Is Nothing = False Then lRowModify("project_type_display") = project_type_display
        If clc_code_t_act_fees.HasValue Then lRowModify("clc_code_t_act_fees") = clc_code_t_act_fees
        If clc_code_t_act_hrs.HasValue Then lRowModify("clc_code_t_act_hrs") = clc_code_t_act_hrs
        If clc_code_t_act_fees_add.HasValue Then lRowModify("clc_code_t_act_fees_add") = clc_code_t_act_fees_add
        If clc_code_t_act_hrs_add.HasValue Then lRowModify("clc_code_t_act_hrs_add") = clc_code_t_act_hrs_add
        If clc_code_t_act_prcntg.HasValue Then lRowModify("clc_code_t_act_prcntg") = clc_code_t_act_prcntg
        If clc_code_t_act_prcntg_add.HasValue Then lRowModify("clc_code_t_act_prcntg_add") = clc_code_t_act_prcntg_add
        If clc_code_t_act_rate.HasValue Then lRowModify("clc_code_t_act_rate") = clc_code_t_act_rate
        If clc_code_tot_act_rate_add.HasValue Then lRowModify("clc_code_tot_act_rate_add") = clc_code_tot_act_rate_add
        If clc_code_t_bgt_fees_fix.HasValue Then lRowModify("clc_code_t_bgt_fees_fix") = clc_code_t_bgt_fees_fix
        If clc_code_t_bdgt_hrs.HasValue Then lRowModify("clc_code_t_bdgt_hrs") = clc_code_t_bdgt_hrs
        If clc_code_t_bdgt_fees_fix_add.HasValue Then lRowModify("clc_code_t_bdgt_fees_fix_add") = clc_code_t_bdgt_fees_fix_add
        If clc_code_t_bdgt_hrs_add.HasValue Then lRowModify("clc_code_t_bdgt_hrs_add") = clc_code_t_bdgt_hrs_add
        If clc_code_t_bgt_rate.HasValue Then lRowModify("clc_code_t_bgt_rate") = clc_code_t_bgt_rate
        If clc_code_t_bdgt_rate_add.HasValue Then lRowModify("clc_code_t_bdgt_rate_add") = clc_code_t_bdgt_rate_add
        If clc_code_t_inv_fees.HasValue Then lRowModify("clc_code_t_inv_fees") = clc_code_t_inv_fees
        If clc_code_t_inv_hrs.HasValue Then lRowModify("clc_code_t_inv_hrs") = clc_code_t_inv_hrs
        If clc_code_t_inv_fees_add.HasValue Then lRowModify("clc_code_t_inv_fees_add") = clc_code_t_inv_fees_add
        If clc_code_t_inv_hrs_add.HasValue Then lRowModify("clc_code_t_inv_hrs_add") = clc_code_t_inv_hrs_add
        If clc_code_t_inv_prcnt.HasValue Then lRowModify("clc_code_t_inv_prcnt") = clc_code_t_inv_prcnt
        If clc_code_t_inv_prcnt_add.HasValue Then lRowModify("clc_code_t_inv_prcnt_add") = clc_code_t_inv_prcnt_add
        If clc_code_t_inv_remng.HasValue Then lRowModify("clc_code_t_inv_remng") = clc_code_t_inv_remng
        If clc_code_t_inv_remng_add.HasValue Then lRowModify("clc_code_t_inv_remng_add") = clc_code_t_inv_remng_add
        If clc_flag_draft_invoice_exists.HasValue Then lRowModify("clc_flag_draft_invoice_exists") = clc_flag_draft_invoice_exists
        If clc_inv_t_bill_fees.HasValue Then lRowModify("clc_inv_t_bill_fees") = clc_inv_t_bill_fees
        If clc_inv_t_bill_prcnt.HasValue Then lRowModify("clc_inv_t_bill_prcnt") = clc_inv_t_bill_prcnt
        If clc_phase_t_act_fees.HasValue Then lRowModify("clc_phase_t_act_fees") = clc_phase_t_act_fees
        If clc_phase_t_act_hrs.HasValue Then lRowModify("clc_phase_t_act_hrs") = clc_phase_t_act_hrs
        If clc_phase_t_act_prcnt.HasValue Then lRowModify("clc_phase_t_act_prcnt") = clc_phase_t_act_prcnt
        If clc_phase_t_act_rate.HasValue Then lRowModify("clc_phase_t_act_rate") = clc_phase_t_act_rate
        If clc_t_prcnt_phase_compl.HasValue Then lRowModify("clc_t_prcnt_phase_compl") = clc_t_prcnt_phase_compl
        If clc_phase_t_bgt_fees_fix.HasValue Then lRowModify("clc_phase_t_bgt_fees_fix") = clc_phase_t_bgt_fees_fix
        If clc_phase_t_bgt_fees_hrly.HasValue Then lRowModify("clc_phase_t_bgt_fees_hrly") = clc_phase_t_bgt_fees_hrly
        If clc_phase_t_bgt_fees_t.HasValue Then lRowModify("clc_phase_t_bgt_fees_t") = clc_phase_t_bgt_fees_t
        If clc_phase_t_bgt_hrs.HasValue Then lRowModify("clc_phase_t_bgt_hrs") = clc_phase_t_bgt_hrs
        If clc_phase_t_bgt_prcnt.HasValue Then lRowModify("clc_phase_t_bgt_prcnt") = clc_phase_t_bgt_prcnt
        If clc_phase_t_bdgt_rate.HasValue Then lRowModify("clc_phase_t_bdgt_rate") = clc_phase_t_bdgt_rate
        If clc_phase_t_inv_fees_fix.HasValue Then lRowModify("clc_phase_t_inv_fees_fix") = clc_phase_t_inv_fees_fix
        If clc_phase_t_inv_fees_hrly.HasValue Then lRowModify("clc_phase_t_inv_fees_hrly") = clc_phase_t_inv_fees_hrly
        If clc_phase_t_inv_fees_remng.HasValue Then lRowModify("clc_phase_t_inv_fees_remng") = clc_phase_t_inv_fees_remng
        If clc_phase_t_inv_fees_remng_fix.HasValue Then lRowModify("clc_phase_t_inv_fees_remng_fix") = clc_phase_t_inv_fees_remng_fix
        If clc_phase_t_inv_fees_t.HasValue Then lRowModify("clc_phase_t_inv_fees_t") = clc_phase_t_inv_fees_t
        If clc_phase_t_inv_prcnt.HasValue Then lRowModify("clc_phase_t_inv_prcnt") = clc_phase_t_inv_prcnt
        If clc_project_retainer_balance.HasValue Then lRowModify("clc_project_retainer_balance") = clc_project_retainer_balance
        If clc_t_cost.HasValue Then lRowModify("clc_t_cost") = clc_t_cost
        If clc_t_invoiced.HasValue Then lRowModify("clc_t_invoiced") = clc_t_invoiced
        If clc_t_net.HasValue Then lRowModify("clc_t_net") = clc_t_net
        If clc_t_profit_accrued.HasValue Then lRowModify("clc_t_profit_accrued") = clc_t_profit_accrued
        If clc_t_profit_cash.HasValue Then lRowModify("clc_t_profit_cash") = clc_t_profit_cash
        If clc_t_profitability.HasValue Then lRowModify("clc_t_profitability") = clc_t_profitability
        If clc_last_inv_amnt.HasValue Then lRowModify("clc_last_inv_amnt") = clc_last_inv_amnt
        If clc_last_inv_date <> Nothing Then lRowModify("clc_last_inv_date") = clc_last_inv_date
        If clc_t_paid.HasValue Then lRowModify("clc_t_paid") = clc_t_paid
        If clc_t_project_balance.HasValue Then lRowModify("clc_t_project_balance") = clc_t_project_balance
        If clc_phase_t_act_fees_cap.HasValue Then lRowModify("clc_phase_t_act_fees_cap") = clc_phase_t_act_fees_cap
        If clc_phase_t_act_hrs_cap.HasValue Then lRowModify("clc_phase_t_act_hrs_cap") = clc_phase_t_act_hrs_cap
        If clc_phase_t_act_prcnt_cap.HasValue Then lRowModify("clc_phase_t_act_prcnt_cap") = clc_phase_t_act_prcnt_cap
        If clc_phase_t_act_rate_cap.HasValue Then lRowModify("clc_phase_t_act_rate_cap") = clc_phase_t_act_rate_cap
        If qb_job_name Is Nothing = False Then lRowModify("qb_job_name") = qb_job_name
        If project_folder_path Is Nothing = False Then lRowModify("project_folder_path") = project_folder_path
        If clc_phase_t_bdgt_prcnt_fix.HasValue Then lRowModify("clc_phase_t_bdgt_prcnt_fix") = clc_phase_t_bdgt_prcnt_fix
        If clc_t_credit.HasValue Then lRowModify("clc_t_credit") = clc_t_credit
        If clc_phase_t_act_prcnt_t.HasValue Then lRowModify("clc_phase_t_act_prcnt_t") = clc_phase_t_act_prcnt_t
        If clc_phase_t_act_hrs_t.HasValue Then lRowModify("clc_phase_t_act_hrs_t") = clc_phase_t_act_hrs_t
        If clc_phase_t_act_rate_t.HasValue Then lRowModify("clc_phase_t_act_rate_t") = clc_phase_t_act_rate_t
        If clc_phase_t_act_fees_t.HasValue Then lRowModify("clc_phase_t_act_fees_t") = clc_phase_t_act_fees_t
        If clc_phase_t_exps.HasValue Then lRowModify("clc_phase_t_exps") = clc_phase_t_exps
        If qblinkid Is Nothing = False Then lRowModify("qblinkid") = qblinkid
        If clc_phase_t_inv_prcnt_fix.HasValue Then lRowModify("clc_phase_t_inv_prcnt_fix") = clc_phase_t_inv_prcnt_fix
        If invoice_output.HasValue Then lRowModify("invoice_output") = invoice_output
        If flag_use_estimated_progress.HasValue Then lRowModify("flag_use_estimated_progress") = flag_use_estimated_progress
        lRowModify.EndEdit()
        ' Update sends the builder's UPDATE for the one modified row filled above.
        _da_project.Update(_ds_project)
        Return True
    End Function
    ''' <summary>
    ''' Deletes only the project row itself. Rows in other tables that carry the project_id are
    ''' handled by gf_DeleteAllProject. The result is whatever SQLNative.ExecuteSql returns.
    ''' </summary>
    Public Function Delete_project(ByVal p_id As Guid) As Boolean
        Dim lSql As String = "DELETE FROM project WHERE project_id = '" & p_id.ToString & "';"
        Dim lData As New SQLNative

        Return lData.ExecuteSql(lSql, False)
    End Function
    ''' <summary>
    ''' Deletes nothing. It returns False when the project has any time_expense, transaction_table
    ''' or invoice row. Otherwise it stores projectId in Session("projecttobedeletedID") and returns
    ''' True.
    ''' </summary>
    Public Shared Function gf_DeleteAllProjectDetails(ByVal projectId As Guid) As Boolean
        Using _con As New SqlClient.SqlConnection(New SQLNative().ConnectionString)


            'time
            Dim lTimeExist As Integer = CType(gf_ExecuteQueryScalar("SELECT COUNT(project_id)FROM time_expense WHERE project_id='" + projectId.ToString + "'", HttpContext.Current.Session("cnGlobal")), Integer)
            ' The checks stop at the first table with rows, so the later counts are not run.
            If lTimeExist > 0 Then
                Return False
            End If
            'Pays-Invoices
            Dim lPaysExist As Integer = CType(gf_ExecuteQueryScalar("SELECT COUNT(project_id)FROM transaction_table WHERE project_id='" + projectId.ToString + "'", HttpContext.Current.Session("cnGlobal")), Integer)
            If lPaysExist > 0 Then
                Return False
            End If
            Dim lInvoiceExist As Integer = CType(gf_ExecuteQueryScalar("SELECT COUNT(project_id)FROM invoice WHERE project_id='" + projectId.ToString + "'", HttpContext.Current.Session("cnGlobal")), Integer)
            If lInvoiceExist > 0 Then
                Return False
            End If


            ' The id is only recorded in the session; no rows are removed by this method.
            HttpContext.Current.Session("projecttobedeletedID") = projectId
            Return True

        End Using
    End Function
    ''' <summary>
    ''' Removes a project everywhere. It first deletes every row with the project_id in each table
    ''' or view that INFORMATION_SCHEMA.COLUMNS lists with a project_id column. It then deletes
    ''' orphaned notes, drawings, submittals and RFIs with their contact rows, the project's
    ''' documents and their contacts, and task types left without a phase. It returns False at the
    ''' first exception; the deletes already run stay done.
    ''' </summary>
    Public Shared Function gf_DeleteAllProject(ByVal projectId As Guid) As Boolean
        Try

            Dim lSqlQuery As String = "SELECT TABLE_NAME FROM information_schema.columns WHERE column_name='project_id';"
            Dim lDT As New DataTable
            lDT = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), lSqlQuery)

            For i As Integer = 0 To lDT.Rows.Count - 1
                ' The table name comes from the catalog query above and is placed in the statement
                ' as it stands.
                lSqlQuery = "DELETE FROM " & lDT.Rows(i)("TABLE_NAME") & " WHERE project_id = '" & projectId.ToString & "';"
                ' SqlCommand.ExecuteNonQuery needs an open connection, so Session("cnGlobal") must
                ' already be open when this runs.
                Dim _cmd2 = New SqlClient.SqlCommand(lSqlQuery, HttpContext.Current.Session("cnGlobal"))
                _cmd2.ExecuteNonQuery()
            Next


            ' These cleanups are not limited to this project: any note without a note_project row
            ' is deleted, whichever project it had. Each parent cleanup runs before the matching
            ' contact cleanup, because the contact rows are found by their parent no longer
            ' existing.
            lSqlQuery = "DELETE FROM note WHERE note_id NOT IN(SELECT note_id FROM note_project);"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSqlQuery)

            lSqlQuery = "DELETE FROM note_contact WHERE note_id NOT IN(SELECT note_id FROM note);"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSqlQuery)

            lSqlQuery = "DELETE FROM drawing WHERE drawing_id NOT IN(SELECT drawing_id FROM drawing_project);"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSqlQuery)

            lSqlQuery = "DELETE FROM drawing_contact WHERE drawing_id NOT IN(SELECT drawing_id FROM drawing);"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSqlQuery)

            lSqlQuery = "DELETE FROM submittal WHERE submittal_id NOT IN(SELECT submittal_id FROM submittal_project);"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSqlQuery)

            lSqlQuery = "DELETE FROM submittal_contact WHERE submittal_id NOT IN(SELECT submittal_id FROM submittal);"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSqlQuery)

            lSqlQuery = "DELETE FROM rfi WHERE rfi_id NOT IN(SELECT rfi_id FROM rfi_project);"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSqlQuery)

            lSqlQuery = "DELETE FROM rfi_contact WHERE rfi_id NOT IN(SELECT rfi_id FROM rfi);"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSqlQuery)

            ' Documents are matched by clc_project_id. Their contact rows are deleted first, while
            ' the subquery can still find the documents.
            lSqlQuery = "DELETE FROM  document_contact WHERE document_id IN(SELECT document_id from document where clc_project_id='" & projectId.ToString & "');"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSqlQuery)

            lSqlQuery = "DELETE FROM document WHERE clc_project_id='" & projectId.ToString & "';"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSqlQuery)

            ' Task types are found by their phase. Those whose project_phase_id matches no phase,
            ' such as phases deleted by the loop above, are removed.
            lSqlQuery = "DELETE FROM project_task_type WHERE project_task_type_id IN( SELECT project_task_type_id FROM project_task_type P LEFT JOIN project_phase PP ON P.project_phase_id = PP.project_phase_id WHERE PP.project_phase_id IS NULL)"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSqlQuery)

            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the projects whose number, name, contact name, leader name, type display, type name
    ''' or status starts with pSearchString, each distinct row once. With no match it returns an
    ''' empty table with the project columns, and on any exception it returns Nothing.
    ''' </summary>
    Public Shared Function gf_ProjectQuickSearch(ByVal projectId As String, ByVal pSearchString As String) As DataTable
        Try

            Dim lSql As String = ""
            Dim lSearchString As String() = {"project_number", "project_name", "clc_contact_name", "clc_project_leader_name", "project_type_display", "clc_project_type_name", "status"}
            Dim dv2 As New List(Of DataRow)
            Dim dt As New DataTable
            Dim lCounter As Integer
            For lCounter = 0 To lSearchString.Count - 1
                ' gf_SqlText only doubles quotes, so % and _ in the search text still act as LIKE
                ' wildcards. The N prefix keeps non-ASCII text as typed.
                lSql = "SELECT * FROM project  WHERE " & lSearchString(lCounter) & " LIKE N'" & gf_SqlText(pSearchString) & "%';"
                dt = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), lSql)
                If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                    ' A project that matches on several columns is added once for each of them.
                    dv2.AddRange(dt.Rows.OfType(Of DataRow)())
                End If
            Next

            If dv2.ToList().Count > 0 Then
                dt = dv2.CopyToDataTable()
                ' ToTable(True) keeps one row from each set that is equal in every column.
                ' Example: searching A finds a project by its number A-1 and by its name Apex, and
                ' the two copies collapse into one.
                dt = dt.DefaultView.ToTable(True)
                Return dt
            End If
            ' WHERE 1=2 still gives the caller the column layout when nothing matched.
            lSql = "SELECT * FROM project  WHERE 1=2;"
            dt = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), lSql)
            Return dt

        Catch ex As Exception
            Return Nothing

        End Try
    End Function
    ''' <summary>
    ''' Selects the listed columns of one project on the caller's open connection. selectcolumnlist
    ''' is joined with commas into the SELECT as given, so it must hold at least one column or
    ''' expression valid against alias I; an empty list yields invalid SQL. When contactid has a
    ''' value the row must belong to that contact and olclientID is ignored; otherwise it must
    ''' belong to olclientID.
    ''' </summary>
    Public Shared Function gf_GetProjectColumnValue(ByVal selectcolumnlist As List(Of String), ByVal projectid As Guid, ByVal olclientID As Short, ByVal contactid As Guid?, ByVal _con As SqlClient.SqlConnection) As DataTable
        Dim _cmd As SqlClient.SqlCommand = _con.CreateCommand
        With _cmd
            .CommandText = "SELECT " & String.Join(",", selectcolumnlist.ToArray()) & "      " _
                & " FROM  project I " _
                & " WHERE  I.project_id = @project_id AND " & If(contactid.HasValue, "I.contact_id =@contact_id", " I.ol_client_id = @ol_client_id  ")

            .CommandType = CommandType.Text
            .Transaction = Nothing

            ' add parameters
            .Parameters.Clear()
            Dim pparam = .Parameters.Add(New SqlClient.SqlParameter("@project_id", SqlDbType.UniqueIdentifier))
            pparam.Value = projectid
            ' The parameter added here matches the condition chosen in the WHERE text above, so
            ' exactly one of @ol_client_id and @contact_id exists.
            If Not contactid.HasValue Then
                pparam = .Parameters.Add(New SqlClient.SqlParameter("@ol_client_id", SqlDbType.Int))
                pparam.Value = olclientID
            Else
                pparam = .Parameters.Add(New SqlClient.SqlParameter("@contact_id", SqlDbType.UniqueIdentifier))
                pparam.Value = contactid
            End If
        End With

        Dim _table As New DataTable("project _total")
        Dim _da As New SqlClient.SqlDataAdapter(_cmd)
        ' Fill leaves the caller's connection open; closing it is the caller's job.
        _da.Fill(_table)
        Return _table
    End Function
    ''' <summary>
    ''' Sums the project's payments, overpayments, credits and retainer draws, each rounded to 2
    ''' places. Refunds are subtracted only when a first query allows it. When nothing matches it
    ''' returns 0, because Nothing in a Decimal function is 0.
    ''' </summary>
    Public Shared Function gf_ProjectTotalPaid(ByVal projectid As Guid, ByVal olclientID As Short) As Decimal
        Using _con As New SqlClient.SqlConnection(New SQLNative().ConnectionString)

            If _con.State <> ConnectionState.Open Then _con.Open()
            Dim _cmd As SqlClient.SqlCommand = _con.CreateCommand
            With _cmd
                ' First query: total overpayments minus total refunds. If either kind has no rows
                ' its SUM is NULL, and so is the difference.
                .CommandText = "SELECT SUM(CASE WHEN T.trans_type = 'Overpayment' THEN T.amount END) - SUM(CASE WHEN T.trans_type = 'Refund' THEN T.amount END) AS REM " &
                                "FROM [transaction_items] T WHERE T.project_id = @project_id AND T.ol_client_id = @ol_client_id"

                ' add parameters
                Dim pparam = .Parameters.Add(New SqlClient.SqlParameter("@project_id", SqlDbType.UniqueIdentifier))
                pparam.Value = projectid
                pparam = .Parameters.Add(New SqlClient.SqlParameter("@ol_client_id", SqlDbType.Int))
                pparam.Value = olclientID

                .Transaction = Nothing

                Dim strTransOv As String = _cmd.ExecuteScalar().ToString()

                ' Non-numeric text from a NULL difference becomes 0, and an exact 0 becomes 1.
                ' Refunds are therefore subtracted whenever both kinds exist and overpayments are
                ' at least as large. Example: overpayments 300 and refunds 100 give 200, so
                ' refunds count. Overpayments 50 and refunds 100 give -50, and with no
                ' overpayments the difference is NULL; in both cases refunds do not count.
                If Not IsNumeric(strTransOv) Then
                    strTransOv = 0
                Else
                    If (strTransOv = 0) Then
                        strTransOv = 1
                    End If
                End If

                .CommandText = "SELECT    SUM   ( ROUND( " &
                                                        "CASE " &
                                                        " WHEN T.trans_type = 'Payment' THEN T.amount " &
                                                        " WHEN T.trans_type = 'Overpayment' THEN T.amount " &
                                                        " WHEN T.trans_type = 'Credit' THEN T.amount "

                ' Without this WHEN, a refund row falls to ELSE NULL, which SUM ignores.
                If strTransOv > 0 Then
                    .CommandText &= " WHEN T.trans_type = 'Refund' THEN T.amount * -1 "
                End If

                ' Retainer items count only when their transaction has flag_payment_from_retainer
                ' = 1 and the item is not flagged as a retainer refund.
                .CommandText &= " WHEN T.trans_type = 'Retainer' AND T1.flag_payment_from_retainer = 1  AND (t.flag_retainer_refund IS NULL OR t.flag_retainer_refund = 0) THEN T.amount " &
                                                          " ELSE NULL " &
                                                         " END,2)) AS 'Payment'" &
                                                " FROM [transaction_items] T" &
                                                        " LEFT JOIN [transaction_table] t1" &
                                                            " ON t.trans_id = t1.trans_id" &
                                                " WHERE " &
                                                    " T.project_id = @project_id AND T.ol_client_id = @ol_client_id"

                .CommandType = CommandType.Text
                .Transaction = Nothing
            End With
            ' Example: payments 400, overpayment 300 and refund 100 give 600 when refunds are
            ' allowed and 700 when they are not.
            Dim _Value = _cmd.ExecuteScalar()
            ' With no matching rows, SUM returns DBNull; the & "" turns it into an empty string,
            ' and the method returns 0.
            If _Value & "" <> "" Then
                Return Decimal.Parse(_Value.ToString)
            Else
                Return Nothing
            End If
        End Using
    End Function
    ''' <summary>
    ''' Sums the project's invoice amounts, each rounded to 2 places with NULL amounts counted as 0.
    ''' is_finalized chooses between finalized (flag_finalized = 1) and non-finalized (= 0)
    ''' invoices; invoices with a NULL flag_finalized count in neither. No matching invoice gives 0.
    ''' </summary>
    Public Shared Function gf_ProjectTotalInvoiced(ByVal projectid As Guid, ByVal olclientID As Short, ByVal is_finalized As Boolean) As Decimal
        Using _con As New SqlClient.SqlConnection(New SQLNative().ConnectionString)
            If _con.State <> ConnectionState.Open Then _con.Open()
            Dim _cmd As SqlClient.SqlCommand = _con.CreateCommand
            _cmd.CommandText = "SELECT  SUM(ROUND( isnull( I.invoice_amount,0),2)) " &
                 " FROM 	invoice I " &
                 " WHERE  I.project_id = @project_id AND  I.ol_client_id = @ol_client_id AND I.flag_finalized =@flag_finalized "
            _cmd.CommandType = CommandType.Text
            _cmd.Transaction = Nothing
            ' add parameters
            _cmd.Parameters.Clear()
            Dim pparam = _cmd.Parameters.Add(New SqlClient.SqlParameter("@project_id", SqlDbType.UniqueIdentifier))
            pparam.Value = projectid
            pparam = _cmd.Parameters.Add(New SqlClient.SqlParameter("@ol_client_id", SqlDbType.Int))
            pparam.Value = olclientID
            pparam = _cmd.Parameters.Add(New SqlClient.SqlParameter("@flag_finalized", SqlDbType.Int))
            pparam.Value = If(is_finalized, 1, 0)

            Dim _Value = _cmd.ExecuteScalar()
            ' DBNull from an empty SUM becomes an empty string here, so the Nothing branch returns
            ' 0.
            If _Value & "" <> String.Empty Then
                Return Decimal.Parse(_Value.ToString)
            Else
                Return Nothing
            End If
        End Using
    End Function
    ''' <summary>
    ''' Looks up the pref_project_types_id whose description equals the display name. An empty
    ''' result or any exception returns the fixed id written in this method instead.
    ''' </summary>
    Public Shared Function gfgetProjectType(ByVal projectDisplayName As String) As String
        Try
            Dim lSql As String
            lSql = "SELECT pref_project_types_id FROM pref_project_types where description='" & gf_SqlText(projectDisplayName) & "';"
            lSql = gf_ExecuteQueryScalar(lSql, HttpContext.Current.Session("cnGlobal"))
            If lSql <> "" Then
                Return lSql
            Else
                Return "00000001-0000-0000-0000-000000000000"
            End If

        Catch ex As Exception
            Return "00000001-0000-0000-0000-000000000000"

        End Try
    End Function
    ''' <summary>
    ''' Reads one value from _tableName._columnName for the row whose _searchby column equals _pid.
    ''' It returns the date of _createDate, or now when that is empty, with the value's time of day
    ''' added. An empty result, an unparsable value or any exception returns Date's default value.
    ''' The column, table and search-column names go into the SQL unquoted.
    ''' </summary>
    Public Shared Function gf_getCompleteDate(ByVal _columnName As String, ByVal _tableName As String, ByVal _searchby As String, ByVal _pid As String, ByVal _createDate As String) As Date
        Try
            Dim lSql As String = gf_ExecuteQueryScalar("SELECT " & _columnName & " FROM " & _tableName & " WHERE " & _searchby & "='" & gf_SqlText(_pid) & "';", HttpContext.Current.Session("cnGlobal"))
            If lSql <> "" Then

                ' Date.Parse reads the text with the current culture; only the time part of the
                ' result is used below.
                Dim _date As Date = Date.Parse(lSql)

                ' Assigning Date.Now to the String parameter turns it into text in the current
                ' culture before gf_ConvertToSystemDate reads it.
                If _createDate = "" Then _createDate = Date.Now
                Dim _columnDate As Date = AOCulture.gf_ConvertToSystemDate(_createDate)
                Dim _timespn As TimeSpan = _date.TimeOfDay
                ' Example: if the stored value's time is 14:30 and the converted create date is at
                ' midnight, the result is that day at 14:30. A converted date that already carries
                ' 09:00 would give 23:30.
                _columnDate = _columnDate.Add(_timespn)
                Return _columnDate
            End If
            Return Nothing
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
#End Region
End Class
