Option Strict On
Option Explicit On


Partial Public Class CalendarDetailView

    '''<summary>
    '''Head1 control.
    '''</summary>
    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead

    '''<summary>
    '''Body1 control.
    '''</summary>
    Protected WithEvents Body1 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''EventDetailsNextPrevious control.
    '''</summary>
    Protected WithEvents EventDetailsNextPrevious As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''otherfilters control.
    '''</summary>
    Protected WithEvents otherfilters As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''advancedfilters control.
    '''</summary>
    Protected WithEvents advancedfilters As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''postback control.
    '''</summary>
    Protected WithEvents postback As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnSelectedTab control.
    '''</summary>
    Protected WithEvents hdnSelectedTab As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnEventId control.
    '''</summary>
    Protected WithEvents hdnEventId As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnRepeating control.
    '''</summary>
    Protected WithEvents hdnRepeating As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnEventType control.
    '''</summary>
    Protected WithEvents hdnEventType As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''ScriptManager1 control.
    '''</summary>
    Protected WithEvents ScriptManager1 As Global.System.Web.UI.ScriptManager

    '''<summary>
    '''pnlMain control.
    '''</summary>
    Protected WithEvents pnlMain As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''lnkPrint control.
    '''</summary>
    Protected WithEvents lnkPrint As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''LnkNew control.
    '''</summary>
    Protected WithEvents LnkNew As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lnkDelete control.
    '''</summary>
    Protected WithEvents lnkDelete As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lnkMyList control.
    '''</summary>
    Protected WithEvents lnkMyList As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''LinkButton3 control.
    '''</summary>
    Protected WithEvents LinkButton3 As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''LinkButton5 control.
    '''</summary>
    Protected WithEvents LinkButton5 As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''LinkButton6 control.
    '''</summary>
    Protected WithEvents LinkButton6 As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''pnlTabBox control.
    '''</summary>
    Protected WithEvents pnlTabBox As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''Tabs control.
    '''</summary>
    Protected WithEvents Tabs As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''Calendar control.
    '''</summary>
    Protected WithEvents Calendar As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''EventDetails control.
    '''</summary>
    Protected WithEvents EventDetails As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''CalendarFilter control.
    '''</summary>
    Protected WithEvents CalendarFilter As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''panel_details control.
    '''</summary>
    Protected WithEvents panel_details As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''lblTextDesc control.
    '''</summary>
    Protected WithEvents lblTextDesc As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''cmdPnlDeleteCurrentEvent control.
    '''</summary>
    Protected WithEvents cmdPnlDeleteCurrentEvent As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''cmdPnlDeletewholeSeries control.
    '''</summary>
    Protected WithEvents cmdPnlDeletewholeSeries As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''cmdAlertCancel control.
    '''</summary>
    Protected WithEvents cmdAlertCancel As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''lblcurrent control.
    '''</summary>
    Protected WithEvents lblcurrent As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblresult control.
    '''</summary>
    Protected WithEvents lblresult As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''hdncurrentID control.
    '''</summary>
    Protected WithEvents hdncurrentID As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnIDcollection control.
    '''</summary>
    Protected WithEvents hdnIDcollection As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnflagcollection control.
    '''</summary>
    Protected WithEvents hdnflagcollection As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnuserid control.
    '''</summary>
    Protected WithEvents hdnuserid As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdndeleteEventothers control.
    '''</summary>
    Protected WithEvents hdndeleteEventothers As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdndeleteEvent control.
    '''</summary>
    Protected WithEvents hdndeleteEvent As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnEditEvent control.
    '''</summary>
    Protected WithEvents hdnEditEvent As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnEditEventOthers control.
    '''</summary>
    Protected WithEvents hdnEditEventOthers As Global.System.Web.UI.WebControls.HiddenField
End Class
