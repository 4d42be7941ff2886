Option Strict On
Option Explicit On

Partial Public Class EMR_InvestigationPackage

    '''<summary>
    '''ScriptManager1 control.
    '''</summary>
    Protected WithEvents ScriptManager1 As Global.System.Web.UI.ScriptManager

    '''<summary>
    '''updateProgress1 control.
    '''</summary>
    Protected WithEvents updateProgress1 As Global.System.Web.UI.UpdateProgress

    '''<summary>
    '''lblTitle control.
    '''</summary>
    Protected WithEvents lblTitle As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''txtSearch control.
    '''</summary>
    Protected WithEvents txtSearch As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''btnSearch control.
    '''</summary>
    Protected WithEvents btnSearch As Global.System.Web.UI.HtmlControls.HtmlInputSubmit

    '''<summary>
    '''hdnChanged control.
    '''</summary>
    Protected WithEvents hdnChanged As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnInSchemeCheck control.
    '''</summary>
    Protected WithEvents hdnInSchemeCheck As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnSelectedRow control.
    '''</summary>
    Protected WithEvents hdnSelectedRow As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''chkSchemeOnly control.
    '''</summary>
    Protected WithEvents chkSchemeOnly As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''grdItemSelection control.
    '''</summary>
    Protected WithEvents grdItemSelection As Global.System.Web.UI.WebControls.GridView

    '''<summary>
    '''Hidden1 control.
    '''</summary>
    Protected WithEvents Hidden1 As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnInsuranceNo control.
    '''</summary>
    Protected WithEvents hdnInsuranceNo As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnSchemeCode control.
    '''</summary>
    Protected WithEvents hdnSchemeCode As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnRoomCode control.
    '''</summary>
    Protected WithEvents hdnRoomCode As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnCVSlno control.
    '''</summary>
    Protected WithEvents hdnCVSlno As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnTRSlno control.
    '''</summary>
    Protected WithEvents hdnTRSlno As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnBedCode control.
    '''</summary>
    Protected WithEvents hdnBedCode As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidResultEntry control.
    '''</summary>
    Protected WithEvents hidResultEntry As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidDurationcheck control.
    '''</summary>
    Protected WithEvents hidDurationcheck As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''btnhidItemCommand control.
    '''</summary>
    Protected WithEvents btnhidItemCommand As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''hiddelecteditem control.
    '''</summary>
    Protected WithEvents hiddelecteditem As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidIndex control.
    '''</summary>
    Protected WithEvents hidIndex As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''UpdatePanel1 control.
    '''</summary>
    Protected WithEvents UpdatePanel1 As Global.System.Web.UI.UpdatePanel

    '''<summary>
    '''hidPdCode control.
    '''</summary>
    Protected WithEvents hidPdCode As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidProdesc control.
    '''</summary>
    Protected WithEvents hidProdesc As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidValidationMessage control.
    '''</summary>
    Protected WithEvents hidValidationMessage As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnDecimalVal control.
    '''</summary>
    Protected WithEvents hdnDecimalVal As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''grdItem control.
    '''</summary>
    Protected WithEvents grdItem As Global.System.Web.UI.WebControls.GridView

    '''<summary>
    '''upditem control.
    '''</summary>
    Protected WithEvents upditem As Global.System.Web.UI.UpdatePanel

    '''<summary>
    '''hidProStatus control.
    '''</summary>
    Protected WithEvents hidProStatus As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''dpSelect control.
    '''</summary>
    Protected WithEvents dpSelect As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''btnShowPrint control.
    '''</summary>
    Protected WithEvents btnShowPrint As Global.System.Web.UI.HtmlControls.HtmlButton

    '''<summary>
    '''txtComment control.
    '''</summary>
    Protected WithEvents txtComment As Global.System.Web.UI.HtmlControls.HtmlTextArea

    '''<summary>
    '''hdnOpnKey control.
    '''</summary>
    Protected WithEvents hdnOpnKey As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''lblUnbilledAmt control.
    '''</summary>
    Protected WithEvents lblUnbilledAmt As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblBilledAmt control.
    '''</summary>
    Protected WithEvents lblBilledAmt As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtUnbAmtOther control.
    '''</summary>
    Protected WithEvents txtUnbAmtOther As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''txtBilledAmtOther control.
    '''</summary>
    Protected WithEvents txtBilledAmtOther As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''txtSchemeAmtOther control.
    '''</summary>
    Protected WithEvents txtSchemeAmtOther As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''txtSchemeAmount control.
    '''</summary>
    Protected WithEvents txtSchemeAmount As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''txtTotalSchemeAmount control.
    '''</summary>
    Protected WithEvents txtTotalSchemeAmount As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''UpdatePanel2 control.
    '''</summary>
    Protected WithEvents UpdatePanel2 As Global.System.Web.UI.UpdatePanel

    '''<summary>
    '''lblMaxCreditLimit control.
    '''</summary>
    Protected WithEvents lblMaxCreditLimit As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''btSave control.
    '''</summary>
    Protected WithEvents btSave As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''Laboratory control.
    '''</summary>
    Protected WithEvents Laboratory As Global.System.Web.UI.HtmlControls.HtmlForm

End Class
