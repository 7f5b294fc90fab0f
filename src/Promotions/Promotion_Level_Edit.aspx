<%@ Page Language="C#" AutoEventWireup="false" EnableEventValidation="false" Inherits="Promotions_Promotion_Level_Edit" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>Promotion level</title></head>
<body>
<form id="Promotionsub" runat="server">
<h2><asp:Label ID="lb99" runat="server" /></h2>
<asp:Label ID="lb8" runat="server" Visible="false" /><asp:Label ID="lb9" runat="server" Visible="false" />
<table>
<tr><td><asp:Label ID="lb0" runat="server" /></td>
<td><asp:TextBox ID="txtPromotionPriceName" runat="server" />
<asp:RequiredFieldValidator ID="RequiredFieldValidator1" runat="server" ControlToValidate="txtPromotionPriceName" ErrorMessage="*" /></td></tr>
<tr><td><asp:Label ID="lb1" runat="server" /></td>
<td><asp:TextBox ID="txtStart" runat="server" />
<asp:RequiredFieldValidator ID="RequiredFieldValidator2" runat="server" ControlToValidate="txtStart" ErrorMessage="*" />
<asp:Label ID="lbStart" runat="server" /></td></tr>
<tr><td><asp:Label ID="lb2" runat="server" /></td>
<td><asp:TextBox ID="txtEnd" runat="server" />
<asp:RequiredFieldValidator ID="RequiredFieldValidator3" runat="server" ControlToValidate="txtEnd" ErrorMessage="*" />
<asp:Label ID="lbEnd" runat="server" /></td></tr>
<tr><td><asp:Label ID="lb3" runat="server" /></td>
<td><asp:RadioButtonList ID="RdoApplied" runat="server" RepeatDirection="Horizontal">
<asp:ListItem Value="1" /><asp:ListItem Value="0" Selected="True" /></asp:RadioButtonList></td></tr>
<tr><td><asp:Label ID="lb4" runat="server" /></td>
<td><asp:RadioButtonList ID="RdoActivated" runat="server" RepeatDirection="Horizontal">
<asp:ListItem Value="1" Selected="True" /><asp:ListItem Value="0" /></asp:RadioButtonList></td></tr>
<tr><td><asp:Label ID="lb5" runat="server" /></td>
<td><span id="ErrMsg1" runat="server"></span><br />
<asp:RadioButton ID="RdoType1" runat="server" GroupName="DiscountType" />
<asp:TextBox ID="txtPercent" runat="server" /> <asp:Label ID="lbb0" runat="server" />
<span id="ErrMsg2" runat="server"></span><br />
<asp:RadioButton ID="RdoType2" runat="server" GroupName="DiscountType" />
<asp:TextBox ID="txtAmount" runat="server" /> <asp:Label ID="lbb1" runat="server" />
<span id="ErrMsg3" runat="server"></span><br />
<asp:RadioButton ID="RdoType3" runat="server" GroupName="DiscountType" />
<asp:TextBox ID="txtBonus" runat="server" /> <asp:Label ID="lbb3" runat="server" />
<span id="ErrMsg4" runat="server"></span><br />
<asp:RadioButton ID="RdoType4" runat="server" GroupName="DiscountType" />
<span id="ErrMsg10" runat="server"></span></td></tr>
<tr><td><asp:CheckBox ID="cbDiscountcoupon" runat="server" /></td>
<td><asp:Label ID="lb6" runat="server" /> <asp:DropDownList ID="ddlDiscountcoupon" runat="server" />
<span id="ErrMsg5" runat="server"></span></td></tr>
</table>
<asp:Button ID="btAddPromo" runat="server" />
<asp:Button ID="btUpdatePromo" runat="server" Visible="false" />
<asp:Button ID="btCanclePromo" runat="server" CausesValidation="false" />
<div><span id="ErrMsg" runat="server"></span></div>
<p><asp:Label ID="LangList" runat="server" /></p>
</form>
</body>
</html>
