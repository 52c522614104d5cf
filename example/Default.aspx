<%@ Page Language="C#" AutoEventWireup="false" Inherits="UI.TrlMixPay.Example.DefaultPage" %>
<%@ Register TagPrefix="uc" TagName="ActPayTrl" Src="~/UCActPayTrl.ascx" %>
<%@ Register TagPrefix="uc" TagName="ActPayTrlDtl" Src="~/UCActPayTrlDtl.ascx" %>
<!DOCTYPE html>
<html>
<head runat="server"><meta charset="utf-8" /><title>差旅費</title></head>
<body>
<form id="form1" runat="server">
  總帳年度 <asp:TextBox ID="TxtAcmYear" runat="server" Columns="4" />
  總帳號 <asp:TextBox ID="TxtAcmNo" runat="server" Columns="6" />
  副帳號 <asp:TextBox ID="TxtAcmNo1" runat="server" Columns="4" />
  付款單年度 <asp:TextBox ID="TxtAcpPayYear" runat="server" Columns="4" />
  付款單號(上一版) <asp:TextBox ID="TxtAcpPayNoPrv" runat="server" Columns="6" />
  付款單號(新) <asp:TextBox ID="TxtAcpPayNoNew" runat="server" Columns="6" />
  <p>
    <asp:Button ID="BtnView" runat="server" Text="View" /> <asp:Button ID="BtnAdd" runat="server" Text="Add" />
    <asp:Button ID="BtnEdit" runat="server" Text="Edit" /> <asp:Button ID="BtnSave" runat="server" Text="Save" />
    <asp:Button ID="BtnDelete" runat="server" Text="Delete" /> <asp:Button ID="BtnCancel" runat="server" Text="Cancel" />
  </p>
  <uc:ActPayTrl ID="UCTrl" runat="server" />
  <uc:ActPayTrlDtl ID="UCDtl" runat="server" />
</form>
</body>
</html>
