Option Strict On
Option Explicit On


Partial Public Class EMR_DoctorHome

    '''<summary>
    '''hdnDefaultRefTransCheck control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnDefaultRefTransCheck As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnStopSlno control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnStopSlno As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnBeingSeenOpt control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnBeingSeenOpt As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''divTriageI control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divTriageI As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''divTriageO control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divTriageO As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''divTriageW control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divTriageW As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''divTriageD control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divTriageD As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''divTriageE control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divTriageE As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''txtRemarks control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtRemarks As Global.System.Web.UI.HtmlControls.HtmlTextArea

    '''<summary>
    '''hdnTvToken control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnTvToken As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnNotification control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnNotification As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''DivExternAdm control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DivExternAdm As Global.System.Web.UI.HtmlControls.HtmlGenericControl
End Class
