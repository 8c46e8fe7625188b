<%@ Page AutoEventWireup="false" Inherits="error_recordnotfound" %>
<!DOCTYPE html>
<html>
<head><title>Record Not Found</title></head>
<body>
    <h3>Record Not Found</h3>
    <p>The record you asked for could not be found.</p>
    <p>Where: <asp:Literal ID="FunctionCall" runat="server" Mode="Encode" /></p>
</body>
</html>
