<%@ Page Language="C#" AutoEventWireup="false" Inherits="_Default" %>
<%@ Register TagPrefix="uc" TagName="ActPayDtlTrl" Src="~/UCActPayDtlTrl.ascx" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>UCActPayDtlTrl</title></head>
<body>
<form id="form1" runat="server">
    活動代號 <asp:TextBox ID="TBAcmNo" runat="server" Text="1" />
    支付項次 <asp:TextBox ID="TBAcpTrlNo" runat="server" Text="1" />
    <asp:Button ID="BtnAdd" runat="server" Text="新增" />
    <asp:Button ID="BtnEdit" runat="server" Text="修改" />
    <asp:Button ID="BtnSave" runat="server" Text="存檔" />
    <asp:Button ID="BtnDelete" runat="server" Text="刪除" />
    <asp:Button ID="BtnCancel" runat="server" Text="取消" />
    <p><asp:Label ID="LblMsg" runat="server" EnableViewState="false" /></p>
    <uc:ActPayDtlTrl ID="UC" runat="server" />
</form>
</body>
</html>
