' Renders a Flash movie into an ASP.NET page as a server control, keeping every setting (file URL,
' size, colour, playback flags, quality) in ViewState so it survives postbacks. During prerender
' it registers an embedded script resource, but only when the browser reports itself as IE. Render
' repeats the same browser test and either writes a script call to CreateIEFlash with the settings
' as arguments, or writes a plain object tag for other browsers. Both paths use Color2Hex for the
' background colour, and both skip all work in design mode.
Option Strict On
Option Explicit On 

Imports System
Imports System.Web.HttpRuntime
Imports System.Web.UI
Imports System.ComponentModel
Imports System.Reflection
Imports System.ComponentModel.Design

<Assembly: WebResource("BriraVik.flasher.js", "text/javascript")>

<DefaultProperty("FlashFile"), ToolboxData("<{0}:Flasher runat=server></{0}:Flasher>")> _
Public Class Flasher
	Inherits System.Web.UI.Control

	<DefaultValue(""), Category("Data"), _
	 Editor(GetType(System.Web.UI.Design.UrlEditor), GetType(System.Drawing.Design.UITypeEditor)), _
	 Description("URL to a Flash (*.swf) file"), Bindable(True)> _
	Public Property FlashFile() As String
		Get
			' CStr of a missing ViewState entry yields Nothing, so an unset URL reads as an empty
			' string, never Nothing.
			Dim s As String = CStr(ViewState("FlashFile"))
			If s Is Nothing Then
				Return String.Empty
			Else
				Return s
			End If
		End Get
		Set(ByVal Value As String)
			ViewState("FlashFile") = Value
		End Set
	End Property

	<Bindable(True), DefaultValue(0), Category("Appearance")> _
	Public Property Width() As Integer
		Get
			If ViewState("Width") Is Nothing Then
				Return 100
			Else
				Return CInt(ViewState("Width"))
			End If
		End Get
		Set(ByVal Value As Integer)
			' Zero or negative values are silently ignored, so the earlier value or the default of
			' 100 stays in place.
			If Value > 0 Then ViewState("Width") = Value
		End Set
	End Property

	<DefaultValue(0), Bindable(True), Category("Appearance")> _
	Public Property Height() As Integer
		Get
			If ViewState("Height") Is Nothing Then
				Return 100
			Else
				Return CInt(ViewState("Height"))
			End If
		End Get
		Set(ByVal Value As Integer)
			If Value > 0 Then ViewState("Height") = Value
		End Set
	End Property

	<Bindable(True), Description("Whether to start playing the animation immediately upon page load"), _
	 DefaultValue(True), Category("Behavior")> _
	Public Property PlayImmediately() As Boolean
		Get
			' An unset entry or a stored True both give True, and only an explicitly stored False
			' gives False.
			If ViewState("Play") Is Nothing OrElse Convert.ToBoolean(ViewState("Play")) Then
				Return True
			End If
			Return False
		End Get
		Set(ByVal Value As Boolean)
			ViewState("Play") = Value
		End Set
	End Property

	
#Region "BackColor: Background color"
	<DefaultValue(0), Bindable(True), Category("Appearance")> _
	Public Property BackColor() As System.Drawing.Color
		Get
			If ViewState("BackColor") Is Nothing Then
				Return System.Drawing.Color.Empty
			End If
			Return CType(ViewState("BackColor"), System.Drawing.Color)
		End Get
		Set(ByVal Value As System.Drawing.Color)
			ViewState("BackColor") = Value
		End Set
	End Property
#End Region

#Region "Menu: Flash animation Right-Click Menu"
	<Bindable(True), DefaultValue(True), Category("Appearance"), _
	 Description("True to display an extended context (right-click) menu")> _
	Public Property Menu() As Boolean
		Get
			If ViewState("Menu") Is Nothing OrElse Convert.ToBoolean(ViewState("Menu")) Then
				Return True
			End If
			Return False
		End Get
		Set(ByVal Value As Boolean)
			ViewState("Menu") = Value
		End Set
	End Property
#End Region

#Region "Loop: Whether to repeatedly play the animation"
	<Category("Behavior"), Bindable(True), DefaultValue(True)> _
	Public Property [Loop]() As Boolean
		Get
			If ViewState("Loop") Is Nothing OrElse Convert.ToBoolean(ViewState("Loop")) Then
				Return True
			End If
			Return False
		End Get
		Set(ByVal Value As Boolean)
			ViewState("Loop") = Value
		End Set
	End Property
#End Region

#Region "Quality"
	''' <summary>
	''' The member names reach the page directly, because Quality.ToString writes the name, e.g.
	''' "AutoHigh", into the rendered markup.
	''' </summary>
	Public Enum QualityEnum As Byte
		AutoHigh
		Best
		High
		Medium
		AutoLow
		Low
	End Enum

	<Category("Appearance"), Bindable(True)> _
	Public Property Quality() As QualityEnum
		Get
			If ViewState("Quality") Is Nothing Then
				Return Flasher.QualityEnum.AutoHigh
			End If
			Return CType(ViewState("Quality"), QualityEnum)
		End Get
		Set(ByVal Value As QualityEnum)
			ViewState("Quality") = Value
		End Set
	End Property
#End Region

	'Handles OnPreRender mostly for including Script File
	Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
		MyBase.OnPreRender(e)

		' At design time nothing is registered, and Render likewise writes nothing.
		If DesignMode Then
			Exit Sub
		End If

		'Let's check that it's IE
		If Context.Request.Browser.Browser.ToUpper = "IE" Then
			' The browser name is upper-cased before comparing, and this test must stay in step
			' with the one in Render, or IE output would call a function whose script was never
			' registered.
			Page.ClientScript.RegisterClientScriptResource(Me.GetType(), "BriraVik.flasher.js")
		End If
	End Sub

	Protected Overrides Sub Render(ByVal output As System.Web.UI.HtmlTextWriter)
		If DesignMode Then
			Exit Sub
		End If

		' Trim makes a whitespace-only URL count as missing, and the exception stops rendering
		' before any markup is written.
		If FlashFile.Trim = "" OrElse Width = 0 OrElse Height = 0 Then
			Throw New ArgumentNullException("FlashFile property is missing")
		End If

		If Context.Request.Browser.Browser.ToUpper = "IE" Then
			'Render IE specific flash code
			RenderForIE(output)
		Else
			'Render flash code for all other browsers
			RenderForAlt(output)
		End If
	End Sub


	Private Sub RenderForAlt(ByVal output As System.Web.UI.HtmlTextWriter)
		With New System.Text.StringBuilder
			.Append("<object type='application/x-shockwave-flash'")
			.Append(" id='")
			.Append(Me.ClientID)
			.Append("' data='")
			' ResolveClientUrl turns an app-relative path such as "~/movies/a.swf" into a URL the
			' browser can resolve from the current page.
			.Append(Page.ResolveClientUrl(Me.FlashFile))
			.Append("' width='")
			.Append(Me.Width.ToString)
			.Append("' height='")
			.Append(Me.Height.ToString)
			' With no colour set, the bgcolor attribute is left out, and the next Append still
			' supplies the quote that closes the height value.
			If Me.BackColor.IsEmpty = False Then
				.Append("' bgcolor='")
				.Append(Me.Color2Hex(Me.BackColor))
			End If
			.Append("' play='")
			' ToLower turns VB's "True"/"False" into "true"/"false".
			.Append(Me.PlayImmediately.ToString.ToLower)
			.Append("' loop='")
			.Append(Me.Loop.ToString.ToLower)
			.Append("' quality='")
			.Append(Me.Quality.ToString)
			.Append("' menu='")
			.Append(Me.Menu.ToString.ToLower)
			.Append("' />")

			output.Write(.ToString)
		End With
	End Sub

	Private Sub RenderForIE(ByVal output As System.Web.UI.HtmlTextWriter)
		With New System.Text.StringBuilder
			' Builds a call such as
			' CreateIEFlash('f1','movies/a.swf',200,100,'',true,true,'AutoHigh',true); where an
			' empty quoted string stands in for an unset BackColor so the argument positions never
			' shift.
			.Append("CreateIEFlash('")
			.Append(Me.ClientID)
			.Append("','")
			.Append(Page.ResolveClientUrl(Me.FlashFile))
			.Append("',")
			.Append(Me.Width.ToString)
			.Append(",")
			.Append(Me.Height.ToString)
			.Append(",'")
			If Me.BackColor.IsEmpty = False Then .Append(Me.Color2Hex(Me.BackColor))
			.Append("',")
			.Append(Me.PlayImmediately.ToString.ToLower)
			.Append(",")
			.Append(Me.Loop.ToString.ToLower)
			.Append(",'")
			.Append(Me.Quality.ToString)
			.Append("',")
			.Append(Me.Menu.ToString.ToLower)
			.Append(");")

			output.Write("<script language='JavaScript'>")
			output.Write(.ToString)
			output.Write("</script>")
		End With
	End Sub

	Public Function Color2Hex(ByVal clr As System.Drawing.Color) As String
		Dim sRed As String
		Dim sGreen As String
		Dim sBlue As String

		'Get the values for sRed, sGreen and sBlue and convert these value to HEX
		Try
			' Hex writes no leading zero, so each channel is padded to two digits; R=10, G=255,
			' B=0 gives "A", "FF", "0", which become "#0AFF00".
			sRed = Hex(clr.R)
			If Len(sRed) < 2 Then sRed = "0" & sRed
			sGreen = Hex(clr.G)
			If Len(sGreen) < 2 Then sGreen = "0" & sGreen
			sBlue = Hex(clr.B)
			If Len(sBlue) < 2 Then sBlue = "0" & sBlue
		Catch
			' On any exception the function returns an empty string instead of a colour.
			Return ""
		End Try

		'Output the HEX String
		Return "#" & sRed & sGreen & sBlue
	End Function

End Class
