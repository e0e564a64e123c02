<%@ Control Language="C#" AutoEventWireup="false" Inherits="UI.ObbeNor.UC.UCActPayDtlTrl" %>
<input type="hidden" id="savescrollpos" runat="server" />
<asp:GridView ID="GV_actPayDtlTrl" runat="server" AutoGenerateColumns="false">
    <Columns>
        <asp:TemplateField HeaderText="刪除">
            <ItemTemplate><asp:CheckBox ID="ctl_Del" runat="server" /></ItemTemplate>
        </asp:TemplateField>
        <asp:TemplateField HeaderText="項次">
            <ItemTemplate>
                <asp:HiddenField ID="ctl_acmYear" runat="server" />
                <asp:HiddenField ID="ctl_acmNo" runat="server" />
                <asp:HiddenField ID="ctl_acmTrlNo" runat="server" />
                <asp:HiddenField ID="ctl_acpPayYear" runat="server" />
                <asp:HiddenField ID="ctl_acpPayNo" runat="server" />
                <asp:HiddenField ID="ctl_acpTrlNo" runat="server" />
                <asp:Label ID="ctl_acdNo" runat="server" />
            </ItemTemplate>
        </asp:TemplateField>
        <asp:TemplateField HeaderText="金額">
            <ItemTemplate>
                <asp:TextBox ID="ctl_acdMoney" runat="server" />
                <asp:Button ID="btn_FMisce" runat="server" Text="..." />
            </ItemTemplate>
        </asp:TemplateField>
    </Columns>
</asp:GridView>
合計 <asp:TextBox ID="ctl_TrlTotalMoney" runat="server" ReadOnly="true" />
<asp:TextBox ID="TBRowQty" runat="server" Text="1" />
<asp:CheckBox ID="CBCopyLastData" runat="server" Text="複製上一筆" />
<asp:Button ID="BtnAddRow" runat="server" Text="新增列" />
<input type="checkbox" id="HideDel_DG_actPayDtlTrl" runat="server" style="display:none" />
<asp:Label ID="ctl_HideDelDataTxt" runat="server" />
