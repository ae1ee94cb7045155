<%@ Page Language="C#" AutoEventWireup="false" Inherits="Chapter7_Rooms_V1.WebForm1" %>
<html>
<body>
<form id="Form1" runat="server">
<asp:DropDownList id="ddlRooms" runat="server" AutoPostBack="True" />
<asp:Label id="Label1" runat="server">Bed Type:</asp:Label>
<asp:Label id="lblBedType" runat="server" Text='<%# DataBinder.Eval(DsRooms1, "Tables[Rooms].DefaultView.[0].BedCode") %>' />
</form>
</body>
</html>
