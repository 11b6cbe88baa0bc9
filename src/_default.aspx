<%@ Page Inherits="zipit11._default" %>
<html>
<body>
<div id="theform" runat="server" visible="false">
<form method="post">
Archive name: <input type="text" name="zipfile"><br>
Folders, one a line:<br>
<textarea name="zippaths" rows="10" cols="60"></textarea><br>
<input type="submit" value="Zip">
</form>
</div>
<div id="theresult" runat="server" visible="false">
<div id="zippedfiles" runat="server"></div>
</div>
</body>
</html>
