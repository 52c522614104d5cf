<%@ Control Language="C#" AutoEventWireup="false" Inherits="UI.TrlMixPay.UC.UCActPayTrlDtl" %>
<input type="hidden" id="savescrollpos" runat="server" />
匯率 <asp:TextBox ID="ctl_aceMoney" runat="server" /> 合計 <asp:TextBox ID="ctl_TrlTotalMoney" runat="server" ReadOnly="true" />
<asp:GridView ID="GV_actPayDtlTrl" runat="server" AutoGenerateColumns="false">
  <Columns>
    <asp:TemplateField HeaderText="刪除"><ItemTemplate><asp:CheckBox ID="ctl_Del" runat="server" /></ItemTemplate></asp:TemplateField>
    <asp:TemplateField><ItemTemplate><input type="hidden" id="ctl_acmYear" runat="server" /></ItemTemplate></asp:TemplateField>
    <asp:TemplateField><ItemTemplate><input type="hidden" id="ctl_acmNo" runat="server" /></ItemTemplate></asp:TemplateField>
    <asp:TemplateField><ItemTemplate><input type="hidden" id="ctl_acmNo1" runat="server" /></ItemTemplate></asp:TemplateField>
    <asp:TemplateField><ItemTemplate><input type="hidden" id="ctl_acpPayYear" runat="server" /></ItemTemplate></asp:TemplateField>
    <asp:TemplateField><ItemTemplate><input type="hidden" id="ctl_acpPayNoPrv" runat="server" /></ItemTemplate></asp:TemplateField>
    <asp:TemplateField><ItemTemplate><input type="hidden" id="ctl_acpTrlNo" runat="server" /></ItemTemplate></asp:TemplateField>
    <asp:TemplateField><ItemTemplate><input type="hidden" id="ctl_acmTrlNo" runat="server" /></ItemTemplate></asp:TemplateField>
    <asp:TemplateField><ItemTemplate><input type="hidden" id="ctl_acdNo" runat="server" /></ItemTemplate></asp:TemplateField>
    <asp:TemplateField HeaderText="飛機"><ItemTemplate><asp:TextBox ID="ctl_acdTrlTAir" runat="server" Columns="6" /></ItemTemplate></asp:TemplateField>
    <asp:TemplateField HeaderText="高鐵"><ItemTemplate><asp:TextBox ID="ctl_acdTrlThsrc" runat="server" Columns="6" /></ItemTemplate></asp:TemplateField>
    <asp:TemplateField HeaderText="汽車"><ItemTemplate><asp:TextBox ID="ctl_acdTrlTCar" runat="server" Columns="6" /></ItemTemplate></asp:TemplateField>
    <asp:TemplateField HeaderText="捷運"><ItemTemplate><asp:TextBox ID="ctl_acdTrlMetro" runat="server" Columns="6" /></ItemTemplate></asp:TemplateField>
    <asp:TemplateField HeaderText="火車"><ItemTemplate><asp:TextBox ID="ctl_acdTrlTRail" runat="server" Columns="6" /></ItemTemplate></asp:TemplateField>
    <asp:TemplateField HeaderText="船舶"><ItemTemplate><asp:TextBox ID="ctl_acdTrlTBoats" runat="server" Columns="6" /></ItemTemplate></asp:TemplateField>
    <asp:TemplateField HeaderText="住宿"><ItemTemplate><asp:TextBox ID="ctl_acdTrlStay" runat="server" Columns="6" /></ItemTemplate></asp:TemplateField>
    <asp:TemplateField HeaderText="雜費"><ItemTemplate><asp:TextBox ID="ctl_acdTrlFMisce" runat="server" Columns="6" /></ItemTemplate></asp:TemplateField>
    <asp:TemplateField HeaderText="日支(外幣)"><ItemTemplate><asp:TextBox ID="ctl_acdTrlAllowanceCrnMoney" runat="server" Columns="6" /></ItemTemplate></asp:TemplateField>
    <asp:TemplateField HeaderText="代辦"><ItemTemplate><asp:TextBox ID="ctl_acdTrlFAgency" runat="server" Columns="6" /></ItemTemplate></asp:TemplateField>
    <asp:TemplateField HeaderText="保險"><ItemTemplate><asp:TextBox ID="ctl_acdTrlFInsurance" runat="server" Columns="6" /></ItemTemplate></asp:TemplateField>
    <asp:TemplateField HeaderText="分攤"><ItemTemplate><asp:TextBox ID="ctl_acdTrlFAssign" runat="server" Columns="6" /></ItemTemplate></asp:TemplateField>
    <asp:TemplateField HeaderText="交際"><ItemTemplate><asp:TextBox ID="ctl_acdTrlFEntertain" runat="server" Columns="6" /></ItemTemplate></asp:TemplateField>
    <asp:TemplateField HeaderText="其他"><ItemTemplate><asp:TextBox ID="ctl_acdTrlFOther" runat="server" Columns="6" /></ItemTemplate></asp:TemplateField>
    <asp:TemplateField HeaderText="金額"><ItemTemplate><asp:TextBox ID="ctl_acdMoney" runat="server" Columns="6" /></ItemTemplate></asp:TemplateField>
  </Columns>
</asp:GridView>
<asp:Button ID="BtnAddRow" runat="server" Text="增加行數" /> <asp:TextBox ID="TBRowQty" runat="server" Text="1" Columns="2" />
<asp:CheckBox ID="CBCopyLastData" runat="server" Text="複製最後一行" />
<input type="checkbox" id="HideDel_DG_actPayDtlTrl" runat="server" /> <asp:Label ID="ctl_HideDelDataTxt" runat="server" />
