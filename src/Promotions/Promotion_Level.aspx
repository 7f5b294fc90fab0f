<%@ Page Language="C#" AutoEventWireup="false" Inherits="Promotions_Promotion_Level" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>Promotion levels</title></head>
<body>
<form id="LevelForm" runat="server">
<asp:GridView ID="Levels" runat="server" AutoGenerateColumns="false">
<Columns>
<asp:HyperLinkField DataTextField="PromotionPriceName" HeaderText="Level" DataNavigateUrlFields="PriceGroupID,SubPriceGroupID,PromotionLevelID"
 DataNavigateUrlFormatString="Promotion_Level_Edit.aspx?PriceGroupID={0}&amp;SubPriceGroupID={1}&amp;PromotionLevelID={2}&amp;NPromotionBaseOn=" />
<asp:BoundField DataField="PromotionLevelStart" HeaderText="Start" DataFormatString="{0:0}" />
<asp:BoundField DataField="PromotionLevelEnd" HeaderText="End" DataFormatString="{0:0}" />
<asp:BoundField DataField="Activated" HeaderText="Activated" />
</Columns>
</asp:GridView>
<asp:HyperLink ID="AddLevel" runat="server" Text="Add a level" />
</form>
</body>
</html>
