<%@ Page Language="C#" Inherits="Talbenor.Web.UI.MapPage" %>
<!DOCTYPE html>
<%-- The example site's map page: the menu and the dialogs of the extender components in web.config. --%>
<html>
<head runat="server">
    <title>Web map</title>
    <link rel="stylesheet" type="text/css" href="css/site.css" />
</head>
<body>
    <form id="form1" runat="server">
        <div id="menu" class="menu" runat="server"></div>
        <asp:PlaceHolder ID="MainContent" runat="server" />
    </form>
</body>
</html>
