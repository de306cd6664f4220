<%@ Page Language="C#" AutoEventWireup="false" Inherits="Reports_Reportcompare_Viewdetail" %>
<!DOCTYPE html>
<html>
<head><title>View detail</title></head>
<body>
    <form id="form1" runat="server">
        <asp:GridView ID="GvReport" runat="server" ShowHeader="False" />
        <asp:Label ID="txtProHis" runat="server" />
        <asp:GridView ID="gvPromo" runat="server" />
        <asp:Label ID="txtOrder" runat="server" />
        <asp:GridView ID="gvOrder" runat="server" />
    </form>
</body>
</html>
