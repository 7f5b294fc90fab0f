Partial Public Class Promotions_Promotion_Level_Edit

    '''<summary>
    '''lb99 control.
    '''</summary>
    Protected WithEvents lb99 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lb8 control.
    '''</summary>
    Protected WithEvents lb8 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lb9 control.
    '''</summary>
    Protected WithEvents lb9 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lb0 control.
    '''</summary>
    Protected WithEvents lb0 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtPromotionPriceName control.
    '''</summary>
    Protected WithEvents txtPromotionPriceName As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''RequiredFieldValidator1 control.
    '''</summary>
    Protected WithEvents RequiredFieldValidator1 As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''lb1 control.
    '''</summary>
    Protected WithEvents lb1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtStart control.
    '''</summary>
    Protected WithEvents txtStart As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''RequiredFieldValidator2 control.
    '''</summary>
    Protected WithEvents RequiredFieldValidator2 As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''lbStart control.
    '''</summary>
    Protected WithEvents lbStart As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lb2 control.
    '''</summary>
    Protected WithEvents lb2 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtEnd control.
    '''</summary>
    Protected WithEvents txtEnd As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''RequiredFieldValidator3 control.
    '''</summary>
    Protected WithEvents RequiredFieldValidator3 As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''lbEnd control.
    '''</summary>
    Protected WithEvents lbEnd As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lb3 control.
    '''</summary>
    Protected WithEvents lb3 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''RdoApplied control.
    '''</summary>
    Protected WithEvents RdoApplied As Global.System.Web.UI.WebControls.RadioButtonList

    '''<summary>
    '''lb4 control.
    '''</summary>
    Protected WithEvents lb4 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''RdoActivated control.
    '''</summary>
    Protected WithEvents RdoActivated As Global.System.Web.UI.WebControls.RadioButtonList

    '''<summary>
    '''lb5 control.
    '''</summary>
    Protected WithEvents lb5 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ErrMsg1 control.
    '''</summary>
    Protected WithEvents ErrMsg1 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''ErrMsg2 control.
    '''</summary>
    Protected WithEvents ErrMsg2 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''RdoType1 control.
    '''</summary>
    Protected WithEvents RdoType1 As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''txtPercent control.
    '''</summary>
    Protected WithEvents txtPercent As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lbb0 control.
    '''</summary>
    Protected WithEvents lbb0 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ErrMsg3 control.
    '''</summary>
    Protected WithEvents ErrMsg3 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''RdoType2 control.
    '''</summary>
    Protected WithEvents RdoType2 As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''txtAmount control.
    '''</summary>
    Protected WithEvents txtAmount As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lbb1 control.
    '''</summary>
    Protected WithEvents lbb1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ErrMsg4 control.
    '''</summary>
    Protected WithEvents ErrMsg4 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''RdoType3 control.
    '''</summary>
    Protected WithEvents RdoType3 As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''txtBonus control.
    '''</summary>
    Protected WithEvents txtBonus As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lbb3 control.
    '''</summary>
    Protected WithEvents lbb3 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ErrMsg10 control.
    '''</summary>
    Protected WithEvents ErrMsg10 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''RdoType4 control.
    '''</summary>
    Protected WithEvents RdoType4 As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''cbDiscountcoupon control.
    '''</summary>
    Protected WithEvents cbDiscountcoupon As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''lb6 control.
    '''</summary>
    Protected WithEvents lb6 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ddlDiscountcoupon control.
    '''</summary>
    Protected WithEvents ddlDiscountcoupon As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ErrMsg5 control.
    '''</summary>
    Protected WithEvents ErrMsg5 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''btAddPromo control.
    '''</summary>
    Protected WithEvents btAddPromo As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btUpdatePromo control.
    '''</summary>
    Protected WithEvents btUpdatePromo As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btCanclePromo control.
    '''</summary>
    Protected WithEvents btCanclePromo As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''ErrMsg control.
    '''</summary>
    Protected WithEvents ErrMsg As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Promotionsub control.
    '''</summary>
    Protected WithEvents Promotionsub As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''LangList control.
    '''</summary>
    Protected WithEvents LangList As Global.System.Web.UI.WebControls.Label

End Class
