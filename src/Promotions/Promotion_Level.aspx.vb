Imports System.Web.UI.WebControls
Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl

''' <summary>
''' The levels of one promotion (PriceGroupID), each opening Promotion_Level_Edit.aspx on that
''' level, and a link that adds one. The links keep NPromotionBaseOn.
''' </summary>
Partial Public Class Promotions_Promotion_Level
    Inherits System.Web.UI.Page
    Protected WithEvents Levels As GridView
    Protected WithEvents AddLevel As HyperLink

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim objDB As New CDBUtil
        Dim objCnn As MySqlConnection = objDB.EstablishConnection()
        Dim BaseOn As String = Server.UrlEncode(Request.QueryString("NPromotionBaseOn"))
        CType(Levels.Columns(0), HyperLinkField).DataNavigateUrlFormatString &= BaseOn
        Levels.DataSource = ClsPromotions.ClsPromotion.GetPromotionLevels(objCnn, objDB, Request.QueryString("PriceGroupID"))
        Levels.DataBind()
        objCnn.Close()
        AddLevel.NavigateUrl = "Promotion_Level_Edit.aspx?PriceGroupID=" & Server.UrlEncode(Request.QueryString("PriceGroupID")) & "&NPromotionBaseOn=" & BaseOn
    End Sub
End Class
