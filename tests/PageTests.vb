Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.Hosting
Imports Xunit

' Runs pages of bin/site through ASP.NET's own hosting, in the application domain it makes for that folder.
Public Class PageHost
	Inherits MarshalByRefObject

	''' <summary>
	''' Called across the application-domain boundary through the proxy that CreateApplicationHost
	''' returns; the page's response text is collected in the writer and handed back as one string.
	''' </summary>
	Public Function Run(ByVal page As String, ByVal query As String, ByVal agent As String) As String
		Dim writer As New StringWriter()
		HttpRuntime.ProcessRequest(New AgentRequest(page, query, writer, agent))
		Return writer.ToString()
	End Function

	Private Class AgentRequest
		Inherits SimpleWorkerRequest

		''' <summary>
		''' User-Agent value reported for this one request.
		''' </summary>
		Private ReadOnly agent As String

		Public Sub New(ByVal page As String, ByVal query As String, ByVal writer As TextWriter, ByVal agent As String)
			MyBase.New(page, query, writer)
			Me.agent = agent
		End Sub

		Public Overrides Function GetKnownRequestHeader(ByVal index As Integer) As String
			' Only the User-Agent slot is answered from the constructor argument; every other
			' known header falls back to the base request.
			If index = HeaderUserAgent Then Return agent
			Return MyBase.GetKnownRequestHeader(index)
		End Function
	End Class
End Class

Public Class PageTests
	''' <summary>
	''' Two user-agent strings, so each test can choose which branch of the page's browser-dependent
	''' rendering runs.
	''' </summary>
	Private Const Chrome As String = "Mozilla/5.0 (X11; Linux x86_64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/131.0.0.0 Safari/537.36"
	Private Const IE As String = "Mozilla/4.0 (compatible; MSIE 6.0; Windows NT 5.1)"

	''' <summary>
	''' Created once for the class; the physical root is the parent of the test run's base
	''' directory, served at virtual path "/".
	''' </summary>
	Private Shared ReadOnly Host As PageHost = CType(ApplicationHost.CreateApplicationHost(GetType(PageHost), "/",
		Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, ".."))), PageHost)

	<Fact>
	Public Sub OtherBrowsersGetObjectTags()
		Dim html As String = Host.Run("Default.aspx", "", Chrome)
		Assert.Contains("<object type='application/x-shockwave-flash' id='Movie' data='movie.swf' width='320' height='240' bgcolor='#0AFF00' play='true' loop='false' quality='Best' menu='false' />", html)
		Assert.Contains("<object type='application/x-shockwave-flash' id='Defaults' data='movie.swf' width='100' height='100' play='true' loop='true' quality='AutoHigh' menu='true' />", html)
		Assert.DoesNotContain("CreateIEFlash", html)
	End Sub

	<Fact>
	Public Sub InternetExplorerGetsTheScriptAndItsCalls()
		Dim html As String = Host.Run("Default.aspx", "", IE)
		Assert.Contains("<script language='JavaScript'>CreateIEFlash('Movie','movie.swf',320,240,'#0AFF00',true,false,'Best',false);</script>", html)
		Assert.Contains("<script language='JavaScript'>CreateIEFlash('Defaults','movie.swf',100,100,'',true,true,'AutoHigh',true);</script>", html)
		' Captures the script reference's query string up to its closing quote; if nothing
		' matches, the whole page is shown as the failure message.
		Dim src As Match = Regex.Match(html, "<script src=""/WebResource\.axd\?([^""]+)""")
		Assert.True(src.Success, html)
		' The captured attribute value is HTML-encoded, so it is decoded into a raw query string
		' before the resource handler is requested with the same agent.
		Dim script As String = Host.Run("WebResource.axd", HttpUtility.HtmlDecode(src.Groups(1).Value), IE)
		Assert.Contains("function CreateIEFlash(id, file, width, height, bgcolor, play, loop, quality, menu)", script)
	End Sub

	<Fact>
	Public Sub BlankFlashFileFailsAtRender()
		' The error text is expected inside the returned response, not as an exception thrown out
		' of Run.
		Assert.Contains("FlashFile property is missing", Host.Run("Missing.aspx", "", Chrome))
	End Sub
End Class
