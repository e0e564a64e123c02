Option Strict On
Option Explicit On


Partial Public Class UCActPayDtlTrl

    '''<summary>
    '''ctl_TrlTotalMoney 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''若要修改，請將欄位宣告從設計檔移到程式碼後置檔。
    '''</remarks>
    Protected WithEvents ctl_TrlTotalMoney As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''savescrollpos 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''若要修改，請將欄位宣告從設計檔移到程式碼後置檔。
    '''</remarks>
    Protected WithEvents savescrollpos As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''GV_actPayDtlTrl 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''若要修改，請將欄位宣告從設計檔移到程式碼後置檔。
    '''</remarks>
    Protected WithEvents GV_actPayDtlTrl As Global.System.Web.UI.WebControls.GridView

    '''<summary>
    '''BtnAddRow 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''若要修改，請將欄位宣告從設計檔移到程式碼後置檔。
    '''</remarks>
    Protected WithEvents BtnAddRow As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''TBRowQty 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''若要修改，請將欄位宣告從設計檔移到程式碼後置檔。
    '''</remarks>
    Protected WithEvents TBRowQty As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''CBCopyLastData 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''若要修改，請將欄位宣告從設計檔移到程式碼後置檔。
    '''</remarks>
    Protected WithEvents CBCopyLastData As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''HideDel_DG_actPayDtlTrl 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''若要修改，請將欄位宣告從設計檔移到程式碼後置檔。
    '''</remarks>
    Protected WithEvents HideDel_DG_actPayDtlTrl As Global.System.Web.UI.HtmlControls.HtmlInputCheckBox

    '''<summary>
    '''ctl_HideDelDataTxt 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''若要修改，請將欄位宣告從設計檔移到程式碼後置檔。
    '''</remarks>
    Protected WithEvents ctl_HideDelDataTxt As Global.System.Web.UI.WebControls.Label
End Class
