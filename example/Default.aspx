<%@ Page %>
<%@ Register TagPrefix="agecal" Namespace="AgeCalWCC.AgeCalWebCustomControls" Assembly="AgeCalWCCAgeCalWebCustomControls" %>
<html>
<head><title>Age calculator</title></head>
<body>
    <form runat="server">
        <agecal:AgeCalWCC ID="AgeCalAnn" runat="server" Name="Ann" ButtonCaption="How old?" />
        <agecal:AgeCalWCC ID="AgeCalBlank" runat="server" />
    </form>
</body>
</html>
