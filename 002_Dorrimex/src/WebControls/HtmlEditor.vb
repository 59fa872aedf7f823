Imports System.Web.UI
Imports System.Web.UI.WebControls


Namespace WebControls

	''' <summary>
	''' Settings for embedding a separate HTML editor page as an object element.
	''' </summary>
	Public Class HtmlEditor

		Private _width As String = "500"
		Private _height As String = "300"
		Private _cssStyle As String = "border:solid 1px;"
		Private _editorHtmlPath As String = "../htmledit/editor.html"
		Private _clientSideId As String

		Public Property Width() As String
			Get
				Return _width
			End Get
			Set(ByVal Value As String)
				_width = Value
			End Set
		End Property

		Public Property Height() As String
			Get
				Return _height
			End Get
			Set(ByVal Value As String)
				_height = Value
			End Set
		End Property

		Public Property CssStyle() As String
			Get
				Return _cssStyle
			End Get
			Set(ByVal Value As String)
				_cssStyle = Value
			End Set
		End Property

		''' <summary>
		''' Declared without a type, so it is Object. The setter stores the value through CStr.
		''' </summary>
		Public Property EditorHtmlPath()
			Get
				Return _editorHtmlPath
			End Get
			Set(ByVal Value)
				_editorHtmlPath = CStr(Value)
			End Set
		End Property

		''' <summary>
		''' Remembers the id and inserts every value into the tag verbatim, with no encoding. With
		''' the defaults it yields data="../htmledit/editor.html" height="300" width="500" and the
		''' given id.
		''' </summary>
		Friend Function GetHtmlRenderString(ByVal ClientSideId As String) As String
			_clientSideId = ClientSideId
			Return "<object" & _
			 " data=""" & _editorHtmlPath & _
			 """ height=""" & _height & _
			 """ width=""" & _width & _
			 """ id=""" & _clientSideId & _
			 """ style=""" & _cssStyle & _
			 """ type=""text/html""></object>"
		End Function

	End Class

End Namespace
