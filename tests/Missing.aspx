<%@ Page LinePragmas="false" %>
<%@ Register TagPrefix="bv" Namespace="BriraVik" Assembly="BriraVik" %>
<bv:Flasher ID="Movie" runat="server" Width="320" />
