<%@ Page LinePragmas="false" %>
<%@ Register TagPrefix="bv" Namespace="BriraVik" Assembly="BriraVik" %>
<html>
<head><title>Flasher</title></head>
<body>
<form runat="server">
<bv:Flasher ID="Movie" runat="server" FlashFile="~/movie.swf" Width="320" Height="240" BackColor="#0AFF00" Loop="false" Quality="Best" Menu="false" />
<bv:Flasher ID="Defaults" runat="server" FlashFile="~/movie.swf" />
</form>
</body>
</html>
