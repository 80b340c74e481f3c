<%@ Page AutoEventWireup="false" CodeBehind="_Default.vb" Inherits="ManageReasonText._Default" %>
<!DOCTYPE html>
<html>
<head>
    <title>Back Office</title>
</head>
<body>
    <form id="form1" runat="server">
    </form>
</body>
</html>
