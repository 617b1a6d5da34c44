' Renders a web control that shows a paged music queue, read over .NET remoting from a queue
' service at a configured machine and port. It has two modes: a list view that shows a summary of
' the first item and one row per item, and a detail view that shows a single item. PreRender runs
' first in list view. It sets MaxRows from ScreenHeight and positions FirstRowIndex, which Render
' then uses to fetch and draw the rows. Clicks on rows and paging buttons post back, and
' RaisePostBackEvent turns those arguments into view-state changes and events. Paging state lives
' in view state, but SelectionType lives in session. SourceID must be set before PreRender and
' Render, because its getter throws while it is unset.
Imports Remote
Imports System.Web
Imports System.Web.UI
Imports System.ComponentModel
Imports System.Configuration

<System.Web.UI.ToolboxData("<{0}:MusicQueue runat=server></{0}:MusicQueue>")> _
Public Class MusicQueue
	Inherits System.Web.UI.Control
	Implements IPostBackEventHandler

	''' <summary>
	''' Candidate values for AlbumHeaderImageSize. Render uses that size as the header image's pixel
	''' width and height and as GetImage2's Height and Width. The property's default of 200 equals
	''' medium.
	''' </summary>
	Public Enum AlbumHeaderSizeEnum
		xsmall = 100
		small = 150
		medium = 200
		large = 300
	End Enum

	''' <summary>
	''' These events are raised only from RaisePostBackEvent through the On* methods. Click follows
	''' a row selection, PageUp and PageDown follow a FirstRowIndex change, and PageBack carries
	''' ReturnToHomePage.
	''' </summary>
	Public Event Click(ByVal sender As Object, ByVal e As EventArgs)
	Public Event PageDown As EventHandler
	Public Event PageUp As EventHandler
	Public Event PageBack(ByVal sender As Object, ByVal e As MusicControlEventArgs)

	Private httpChannel As Integer = 7007
	Private machineName As String = "localhost"

	Public Sub New()
		If ConfigurationManager.AppSettings("httpChannel") IsNot Nothing Then
			' The setting is a string converted implicitly to Integer, so a non-numeric value
			' throws when the control is constructed.
			httpChannel = ConfigurationManager.AppSettings("httpChannel")
		End If
		If ConfigurationManager.AppSettings("machineName") IsNot Nothing Then
			machineName = ConfigurationManager.AppSettings("machineName")
		End If
		' The check runs for both the default and a configured name, and the comparison ignores
		' case, so "LocalHost" also becomes this computer's name.
		machineName = ConvertMachineName(machineName)
	End Sub

	Private Function ConvertMachineName(ByVal name As String) As String
		If String.Compare(name, "localhost", True) = 0 Then
			Return My.Computer.Name
		Else
			Return name
		End If
	End Function

	''' <summary>
	''' Kept in Session rather than ViewState, so the mode survives across pages and is shared by
	''' every control in the session that reads this key. When unset it defaults to ByItem. It
	''' chooses both the fetch and the rendering branch in Render.
	''' </summary>
	Public Property SelectionType() As Remote.MediaLibrarySelectionEnum
		Get
			Dim x As Object = Page.Session("SelectionType")
			If x Is Nothing Then
				Return Remote.MediaLibrarySelectionEnum.ByItem
			Else
				Return CType(x, Remote.MediaLibrarySelectionEnum)
			End If
		End Get
		Set(ByVal Value As Remote.MediaLibrarySelectionEnum)
			Page.Session("SelectionType") = Value
		End Set
	End Property

	''' <summary>
	''' Absolute queue index of the item shown in detail view. UpdateSelection sets it, and PlayItem
	''' and the parameterless DeleteItem act on it.
	''' </summary>
	Public Property DetailedItemIndex() As Integer
		Get
			Dim x As Object = ViewState("DetailedItemIndex")
			If x Is Nothing Then
				Return 0
			Else
				Return CType(x, Integer)
			End If
		End Get
		Set(ByVal Value As Integer)
			ViewState("DetailedItemIndex") = Value
		End Set
	End Property

	''' <summary>
	''' Absolute queue index of the first list row, so on-screen row i is queue item FirstRowIndex +
	''' i. Paging moves it by MaxRows.
	''' </summary>
	Public Property FirstRowIndex() As Integer
		Get
			Dim x As Object = ViewState("FirstRowIndex")
			If x Is Nothing Then
				Return 0
			Else
				Return CType(x, Integer)
			End If
		End Get
		Set(ByVal Value As Integer)
			ViewState("FirstRowIndex") = Value
		End Set
	End Property

	Public Property AlbumHeaderImageSize() As Integer
		Get
			Dim x As Object = ViewState("AlbumHeaderImageSize")
			If x Is Nothing Then
				Return 200
			Else
				Return CType(x, Integer)
			End If
		End Get
		Set(ByVal Value As Integer)
			ViewState("AlbumHeaderImageSize") = Value
		End Set
	End Property

	''' <summary>
	''' Returns Nothing when it has never been set.
	''' </summary>
	Public Property FilterLevel1() As String
		Get
			Return ViewState("FilterLevel1")
		End Get
		Set(ByVal Value As String)
			ViewState("FilterLevel1") = Value
		End Set
	End Property

	''' <summary>
	''' Holds the list page's FirstRowIndex while detail view is shown, so that MoveToPreviousPage
	''' can return to the same page.
	''' </summary>
	Public Property RowIndexLevel1() As Integer
		Get
			Dim x As Object = ViewState("RowIndexLevel1")
			If x Is Nothing Then
				Return 0
			Else
				Return CType(x, Integer)
			End If
		End Get
		Set(ByVal Value As Integer)
			ViewState("RowIndexLevel1") = Value
		End Set
	End Property

	''' <summary>
	''' Defaults to True, so the first list PreRender centres on the now-playing item and then
	''' clears the flag. The setter stores "True" or "False", and CType turns that text back into a
	''' Boolean.
	''' </summary>
	Public Property ViewNowPlaying() As Boolean
		Get
			Dim x As Object = ViewState("ViewNowPlaying")
			If x Is Nothing Then
				Return True
			Else
				Return CType(x, Boolean)
			End If
		End Get
		Set(ByVal Value As Boolean)
			ViewState("ViewNowPlaying") = Value.ToString
		End Set
	End Property

	''' <summary>
	''' Set to True by a row click and to False by PageBack. Render shows the back button only while
	''' it is True.
	''' </summary>
	Public Property PageBackVisible() As Boolean
		Get
			Dim x As Object = ViewState("PageBackVisible")
			If x Is Nothing Then
				Return False
			Else
				Return CType(x, Boolean)
			End If
		End Get
		Set(ByVal Value As Boolean)
			ViewState("PageBackVisible") = Value
		End Set
	End Property

	''' <summary>
	''' Recomputed in every Render from FirstRowIndex, so any value set beforehand is overwritten.
	''' </summary>
	Public Property PageUpVisible() As Boolean
		Get
			Dim x As Object = ViewState("PageUpVisible")
			If x Is Nothing Then
				Return False
			Else
				Return CType(x, Boolean)
			End If
		End Get
		Set(ByVal Value As Boolean)
			ViewState("PageUpVisible") = Value
		End Set
	End Property

	''' <summary>
	''' Reset to False in every Render and set to True only when the fetch returns more than MaxRows
	''' items.
	''' </summary>
	Public Property PageDownVisible() As Boolean
		Get
			Dim x As Object = ViewState("PageDownVisible")
			If x Is Nothing Then
				Return False
			Else
				Return CType(x, Boolean)
			End If
		End Get
		Set(ByVal Value As Boolean)
			ViewState("PageDownVisible") = Value
		End Set
	End Property

	''' <summary>
	''' When True, Render adds mcfocusable and R/C grid attributes and focus/blur handlers to rows
	''' and paging buttons. When unset it reads as False.
	''' </summary>
	<System.ComponentModel.Browsable(False)>
	Public Property isMCERunning() As Boolean
		Get
			Dim x As Object = ViewState("MCERunning")
			If x Is Nothing Then
				Return False
			Else
				Return CType(x, Integer)
			End If
		End Get
		Set(ByVal Value As Boolean)
			ViewState("MCERunning") = Value
		End Set
	End Property

	''' <summary>
	''' CalculateRows derives MaxRows from this value. It is 0 until assigned.
	''' </summary>
	<System.ComponentModel.Browsable(False)>
	Public Property ScreenHeight() As Integer
		Get
			Dim x As Object = ViewState("ScreenHeight")
			If x Is Nothing Then
				Return 0
			Else
				Return CType(x, Integer)
			End If
		End Get
		Set(ByVal Value As Integer)
			ViewState("ScreenHeight") = Value
		End Set
	End Property

	''' <summary>
	''' Rows per page and the paging step. PreRender sets it in list view only.
	''' </summary>
	<System.ComponentModel.Browsable(False)>
	Public Property MaxRows() As Integer
		Get
			Dim x As Object = ViewState("MaxRows")
			If x Is Nothing Then
				Return 0
			Else
				Return CType(x, Integer)
			End If
		End Get
		Set(ByVal Value As Integer)
			ViewState("MaxRows") = Value
		End Set
	End Property

	''' <summary>
	''' -1 marks "not set". Every remote queue and player call passes the SourceID to pick the
	''' queue.
	''' </summary>
	Private _sourceID As Integer = -1

	<System.ComponentModel.Browsable(False)>
	Public Property SourceID() As Integer
		Get
			If _sourceID = -1 Then
				Throw New System.Exception("SourceID not initialized in MusicQueue.vb")
			End If
			Return _sourceID
		End Get
		Set(ByVal Value As Integer)
			_sourceID = Value
		End Set
	End Property

	''' <summary>
	''' A single-item list returns that item without quotes. Otherwise items are quoted and joined
	''' with ", ", then cut to NumChars including the "..." suffix. For example, {"A","B"} gives
	''' "'A', 'B'" (8 chars), and with NumChars 6 this becomes "'A'...". An empty list returns "".
	''' </summary>
	Public Function ConvertMultiValueToString(ByVal al As ArrayList, ByVal NumChars As Integer)

		Dim i As Integer
		Dim tmp As String = ""

		If al.Count = 1 Then
			Return al.Item(0)
		End If

		For i = 0 To al.Count - 1
			If i = 0 Then
				tmp &= "'" & al.Item(i) & "'"
			Else
				tmp &= ", '" & al.Item(i) & "'"
			End If
		Next

		If tmp.Length > NumChars Then tmp = tmp.Substring(0, (NumChars - 3)) & "..."

		Return tmp
	End Function

	''' <summary>
	''' Builds the text such as "Track 5, 3:25, 1999" for Track "5", Duration 205 and year "1999".
	''' The track part appears only when Track is non-empty. The year is left out when it is
	''' Nothing, empty or "unknown" in any case.
	''' </summary>
	Public Function GetQItemInfoAsString(ByVal mItem As Remote.MediaItem)
		Dim tmp As String = ""

		If mItem.Track.Length Then
			tmp = "Track " & mItem.Track & ", "
		End If
		tmp &= CalcTime(mItem.Duration)
		If mItem.YearReleased IsNot Nothing AndAlso (mItem.YearReleased.Length > 0 And Not (mItem.YearReleased.ToLower.CompareTo("unknown") = 0)) Then
			tmp &= ", " & mItem.YearReleased
		End If

		Return tmp
	End Function

	Public Function MakeJavaScriptString(ByVal s As String) As String
		If s IsNot Nothing Then
			Dim sb As New System.Text.StringBuilder(s.Length)
			For Each c As Char In s
				Select Case c
					Case "\"c
						sb.Append("\\")
					Case "'"c
						sb.Append("\'")
					Case """"c, "<"c, ">"c, "&"c
						sb.Append("\u" & AscW(c).ToString("x4"))
					Case Else
						If AscW(c) < 32 OrElse AscW(c) = &H2028 OrElse AscW(c) = &H2029 Then
							sb.Append("\u" & AscW(c).ToString("x4"))
						Else
							sb.Append(c)
						End If
				End Select
			Next
			Return sb.ToString()
		Else
			Return ""
		End If
	End Function

	''' <summary>
	''' Only single quotes are escaped here, with a backslash. Nothing gives "".
	''' </summary>
	Public Function MakeHTMLString(ByVal s As String) As String
		If s IsNot Nothing Then
			Return s.Replace("'", "\'")
		Else
			Return ""
		End If
	End Function

	''' <summary>
	''' URL-encodes first and then escapes the result, so the text is safe for the JavaScript
	''' literal built from it.
	''' </summary>
	Public Function MakeHTMLFileName(ByVal s As String) As String
		Return MakeJavaScriptString(System.Web.HttpUtility.UrlEncode(s))
	End Function

	''' <summary>
	''' HtmlTextWriter attaches pending attributes to the next tag begun, so they are added before
	''' RenderBeginTag. The text is HTML-encoded. The optional ids, such as qItemAlbum, are the
	''' elements that the row handlers update on the client.
	''' </summary>
	Private Sub RenderDivElement(ByVal output As System.Web.UI.HtmlTextWriter, ByVal CssClass As String, ByVal Text As String, Optional ByVal DivID As String = Nothing)
		output.AddAttribute("class", CssClass)
		If DivID IsNot Nothing Then
			output.AddAttribute("id", DivID)
		End If
		output.RenderBeginTag("div")
		output.Write(System.Web.HttpUtility.HtmlEncode(Text))
		output.RenderEndTag()
		output.WriteLine()
	End Sub

	Protected Overrides Sub Render(ByVal output As HtmlTextWriter)

		Dim cs As ClientScriptManager = Page.ClientScript
		Dim qItems As ArrayList = Nothing
		Dim rowsAvailable As Boolean = True
		Dim i As Integer
		Dim iMQ As Remote.iMusicQueue
		Dim qItem As Remote.MediaItem = Nothing
		Dim AlbumImage As String

		AlbumImage = Page.TemplateSourceDirectory & "/Images/iNetRadio.jpg"

		' GetObject only builds a remoting proxy. The network is reached when a method is called
		' on it.
		iMQ = Activator.GetObject(GetType(Remote.iMusicQueue), "http://" & machineName & ":" & httpChannel & "/RemoteMusicQueueObject.soap")

		Select Case SelectionType

			Case Remote.MediaLibrarySelectionEnum.ByItemDetail
				' Detail view fetches exactly one item, at DetailedItemIndex.
				qItems = iMQ.MQGetItems(SourceID, DetailedItemIndex, 1)

			Case Else
				' Asks for one item more than fits on the page. That extra item is never drawn,
				' because the row loop stops at MaxRows - 1, but its presence enables page down.
				' For example, MaxRows 8 with 9 items returned shows 8 rows and a page-down
				' button.
				qItems = iMQ.MQGetItems(SourceID, FirstRowIndex, MaxRows + 1)

		End Select

		' A Nothing result and an empty list are both treated as "no rows", which later shows "No
		' items in Queue."
		If qItems Is Nothing Then
			rowsAvailable = False
		ElseIf qItems.Count = 0 Then
			rowsAvailable = False
		End If

		' The first fetched item feeds the summary header in list view and all content in detail
		' view.
		If rowsAvailable Then qItem = qItems.Item(0)

		' Outer table, row and cell. All three are closed by the last RenderEndTag calls of this
		' method, together with the wrapper table.
		output.AddAttribute("id", ClientID)
		output.AddAttribute("cellspacing", "0")
		output.AddAttribute("cellpadding", "0")
		output.AddAttribute("width", "100%")
		output.AddAttribute("height", "100%")
		output.AddAttribute("runat", "server")
		output.RenderBeginTag("table")

		output.AddAttribute("id", ClientID & "_Row")
		output.RenderBeginTag("tr")
		output.AddAttribute("valign", "top")
		output.AddAttribute("width", "100%")
		output.AddAttribute("id", ClientID & "_Cell")
		output.RenderBeginTag("td")
		output.WriteLine()


		Select Case SelectionType
			' The list view header summarises the first fetched item. Its image id qItemAlbumImage
			' and the div ids qItemAlbum, qItemArtist and qItemInfo are the targets that row hover
			' or focus handlers rewrite. No header is drawn when there is no item.
			Case Remote.MediaLibrarySelectionEnum.ByItem
				'
				'	Get art for album and display
				'
				Dim ImageTemplate As String = String.Format("{0}/GetImage2.aspx?Height={1}&Width={2}", Page.TemplateSourceDirectory, AlbumHeaderImageSize, AlbumHeaderImageSize)

				If Not qItem Is Nothing Then
					output.AddAttribute("cellpadding", "0")
					output.AddAttribute("cellspacing", "0")
					output.AddAttribute("border", "0")
					output.AddAttribute("width", "100%")
					output.AddAttribute("height", "43%")
					output.AddAttribute("id", ClientID & "_Summary")
					output.RenderBeginTag("table")

					output.RenderBeginTag("tr")
					output.WriteLine()

					output.AddAttribute("width", "25%")
					output.AddAttribute("class", "albumTD")
					output.RenderBeginTag("td")
					output.AddAttribute("align", "center")
					output.RenderBeginTag("p")
					output.AddAttribute("width", AlbumHeaderImageSize & "px")
					output.AddAttribute("height", AlbumHeaderImageSize & "px")
					output.AddAttribute("border", "0")
					' Without a cover-art ID the URL has no ID parameter. With size 200 it reads
					' GetImage2.aspx?Height=200&Width=200, and then &ID= is appended when an ID
					' exists.
					If qItem.AlbumCoverArtID IsNot Nothing Then
						output.AddAttribute("src", ImageTemplate & "&ID=" & qItem.AlbumCoverArtID)
					Else
						output.AddAttribute("src", ImageTemplate)
					End If
					output.AddAttribute("class", "albumArt")
					output.AddStyleAttribute("margin", "10px")
					output.AddAttribute("id", "qItemAlbumImage")
					output.RenderBeginTag("img")
					' These three calls close img, p and the art cell, in that order.
					output.RenderEndTag()
					output.RenderEndTag()
					output.RenderEndTag()

					output.WriteLine()

					output.AddAttribute("width", "75%")
					output.AddAttribute("class", "albumInfo")
					output.RenderBeginTag("td")
					output.WriteLine()

					RenderDivElement(output, "albumTitle", qItem.Album, "qItemAlbum")
					RenderDivElement(output, "albumArtist", qItem.Artist, "qItemArtist")
					RenderDivElement(output, "albumInfo", GetQItemInfoAsString(qItem), "qItemInfo")

					' These calls close the info cell, the summary row and the summary table.
					output.RenderEndTag()
					output.RenderEndTag()
					output.RenderEndTag()

					output.WriteLine()
				End If


			' Detail view draws four text divs and then nested tables with the cover art beside
			' the album and artist. None of these divs have ids, so no client handler rewrites
			' them.
			Case Remote.MediaLibrarySelectionEnum.ByItemDetail
				'
				'	Get art for album and display
				'
				Dim ReleaseDate As String
				Dim Track As String
				Dim ImageTemplate As String = String.Format("{0}/GetImage2.aspx?Height={1}&Width={2}", Page.TemplateSourceDirectory, AlbumHeaderImageSize, AlbumHeaderImageSize)

				' Exit Select leaves only this Select. Rendering continues with the wrapper, where
				' rowsAvailable is False.
				If qItem Is Nothing Then Exit Select

				Track = qItem.Track
				If Track.Length = 0 Then
					Track = ""
				End If

				ReleaseDate = qItem.YearReleased
				' This matches "Unknown" anywhere in the text and is case-sensitive, which differs
				' from the exact, case-insensitive test in GetQItemInfoAsString.
				If ReleaseDate Is Nothing OrElse ReleaseDate.Contains("Unknown") Then
					ReleaseDate = "Release date not available"
				End If

				RenderDivElement(output, "songDetailsTitle", qItem.SongOrTitle)
				RenderDivElement(output, "songDetailsInfo", "Duration: " & CalcTime(qItem.Duration))
				RenderDivElement(output, "songDetailsInfo", "Track: " & Track)
				RenderDivElement(output, "songDetailsReleaseDate", "Released: " & ReleaseDate)

				output.AddAttribute("cellpadding", "0")
				output.AddAttribute("cellspacing", "0")
				output.AddAttribute("border", "0")
				output.AddAttribute("width", "100%")
				output.AddAttribute("height", "43%")
				output.RenderBeginTag("table")
				output.RenderBeginTag("tr")
				output.AddAttribute("width", "100%")
				output.AddAttribute("class", "albumTD")
				output.RenderBeginTag("td")
				output.WriteLine()

				output.AddAttribute("cellpadding", "0")
				output.AddAttribute("cellspacing", "0")
				output.AddAttribute("border", "0")
				output.AddAttribute("width", "100%")

				output.RenderBeginTag("table")
				output.RenderBeginTag("tr")
				output.WriteLine()

				output.AddAttribute("width", "25%")
				output.RenderBeginTag("td")
				output.AddAttribute("align", "center")
				output.RenderBeginTag("p")
				output.AddAttribute("width", AlbumHeaderImageSize & "px")
				output.AddAttribute("height", AlbumHeaderImageSize & "px")
				output.AddAttribute("border", "0")
				If qItem.AlbumCoverArtID IsNot Nothing Then
					output.AddAttribute("src", ImageTemplate & "&ID=" & qItem.AlbumCoverArtID)
				Else
					output.AddAttribute("src", ImageTemplate)
				End If
				output.AddAttribute("class", "albumArt")
				output.AddStyleAttribute("margin", "10px")
				output.RenderBeginTag("img")
				output.RenderEndTag()
				output.RenderEndTag()
				output.RenderEndTag()

				output.WriteLine()

				output.AddAttribute("width", "75%")
				output.RenderBeginTag("td")
				output.WriteLine()

				RenderDivElement(output, "songDetailsAlbum", qItem.Album)
				RenderDivElement(output, "songDetailsArtist", qItem.Artist)

				output.RenderEndTag()
				output.RenderEndTag()
				output.RenderEndTag()
				output.WriteLine()

				output.RenderEndTag()
				output.RenderEndTag()
				output.RenderEndTag()
				output.WriteLine()

		End Select

		' The wrapper table's row and cell hold either the empty-queue message or the list. They
		' are closed in the final block of this method.
		output.AddAttribute("cellspacing", "0")
		output.AddAttribute("cellpadding", "0")
		output.AddAttribute("width", "100%")
		output.AddAttribute("id", ClientID & "_Wrapper")
		output.RenderBeginTag("table")
		output.RenderBeginTag("tr")
		output.RenderBeginTag("td")
		output.WriteLine()

		' In the empty case a td is written straight inside the wrapper's td.
		If Not rowsAvailable Then
			output.AddAttribute("width", "100%")
			output.AddAttribute("height", "100px")
			output.AddAttribute("class", "selectMusicTable")
			output.RenderBeginTag("td")
			output.AddAttribute("class", "noItems")
			output.RenderBeginTag("div")
			output.Write("No items in Queue.")
			output.RenderEndTag()
			output.RenderEndTag()
		Else
			'
			'	Build the Music Library List
			'
			Select Case SelectionType
				' Only list view draws rows. In detail view with rows, the wrapper holds at most
				' the paging bar.
				Case Remote.MediaLibrarySelectionEnum.ByItem
					Dim ImageTemplate As String = String.Format("{0}/GetImage2.aspx?Height={1}&Width={2}", Page.TemplateSourceDirectory, AlbumHeaderImageSize, AlbumHeaderImageSize)

					Dim QIImage As String
					output.AddAttribute("cellpadding", "2")
					output.AddAttribute("cellspacing", "2")
					output.AddAttribute("border", "0")
					output.AddAttribute("class", "queueViewTable")
					output.AddAttribute("id", "queueViewTable")

					output.RenderBeginTag("table")
					' Always emits MaxRows tr elements, leaving the rows past the last item empty.
					' For example, MaxRows 8 with 5 items gives 3 empty rows, which keeps the page
					' height steady.
					For i = 0 To MaxRows - 1

						output.RenderBeginTag("tr")

						If i < qItems.Count Then
							qItem = qItems.Item(i)
							If qItem.AlbumCoverArtID IsNot Nothing Then
								QIImage = ImageTemplate & "&ID=" & qItem.AlbumCoverArtID
							Else
								QIImage = ImageTemplate
							End If
							' The + operators bind tighter than &, so the id holds a 1-based
							' absolute position. For example, i 2 with FirstRowIndex 16 gives
							' QI_19.
							output.AddAttribute("id", "QI_" & i + FirstRowIndex + 1)
							output.AddAttribute("class", "queueViewTD")

							' For MCE, rows get grid coordinates R = 20 + i and C = 1, and
							' hovering moves focus, so the focus handler updates the header.
							' Otherwise the mouseover handler updates the header itself.
							If isMCERunning Then
								output.AddAttribute("mcfocusable", "true")
								output.AddAttribute("R", (20 + i).ToString())
								output.AddAttribute("C", "1")
								output.AddAttribute("onmouseover", "this.className='queueViewTD_Hover';this.focus();")
								output.AddAttribute("onmouseout", "this.className='queueViewTD';this.blur()")
								output.AddAttribute("onblur", "this.className='queueViewTD'")
								' A nonzero AND with AllRadio marks a radio item. Radio rows
								' update qItemDescription and qItemCategory instead of the album
								' fields. Every value passes through MakeJavaScriptString because
								' it sits inside a single-quoted literal in an attribute.
								If (qItem.Type And Remote.MediaItemTypeEnum.AllRadio) Then
									output.AddAttribute("onfocus", "this.className='queueViewTD_Hover';UpdateFieldOnFocus('qItemDescription','" & MakeJavaScriptString(qItem.StationDescription) & "');UpdateFieldOnFocus('qItemCategory','" & MakeJavaScriptString(qItem.GenreOrCategory & " [" & qItem.ServiceType & "]") & "');UpdateImageOnFocus('qItemAlbumImage','" & MakeJavaScriptString(QIImage) & "')")
								Else
									output.AddAttribute("onfocus", "this.className='queueViewTD_Hover';UpdateFieldOnFocus('qItemAlbum','" & MakeJavaScriptString(qItem.Album) & "');" & "UpdateFieldOnFocus('qItemArtist','" & MakeJavaScriptString(qItem.Artist) & "');" & "UpdateFieldOnFocus('qItemInfo','" & MakeJavaScriptString(GetQItemInfoAsString(qItem)) & "');" & "UpdateImageOnFocus('qItemAlbumImage','" & MakeJavaScriptString(QIImage) & "')")
								End If

							Else
								output.AddAttribute("onmouseout", "this.className='queueViewTD'")
								If (qItem.Type And Remote.MediaItemTypeEnum.AllRadio) Then
									output.AddAttribute("onmouseover", "this.className='queueViewTD_Hover';UpdateFieldOnFocus('qItemDescription','" & MakeJavaScriptString(qItem.StationSetting) & "');UpdateFieldOnFocus('qItemCategory','" & MakeJavaScriptString(qItem.GenreOrCategory & " [" & qItem.ServiceType & "]") & "');UpdateImageOnFocus('qItemAlbumImage','" & MakeJavaScriptString(QIImage) & "')")
								Else
									output.AddAttribute("onmouseover", "this.className='queueViewTD_Hover';UpdateFieldOnFocus('qItemAlbum','" & MakeJavaScriptString(qItem.Album) & "');" & "UpdateFieldOnFocus('qItemArtist','" & MakeJavaScriptString(qItem.Artist) & "');" & "UpdateFieldOnFocus('qItemInfo','" & MakeJavaScriptString(GetQItemInfoAsString(qItem)) & "');" & "UpdateImageOnFocus('qItemAlbumImage','" & MakeJavaScriptString(QIImage) & "')")
								End If

							End If
							' The postback argument is the on-page row index i, for example "2"
							' for the third row. RaisePostBackEvent adds FirstRowIndex to it.
							output.AddAttribute("onclick", "this.className='queueViewTD_Active';" & cs.GetPostBackEventReference(Me, i))
							output.RenderBeginTag("td")
							output.WriteLine()

							output.AddAttribute("cellpadding", "0")
							output.AddAttribute("cellspacing", "0")
							output.AddAttribute("border", "0")
							output.AddAttribute("width", "100%")
							output.RenderBeginTag("table")
							output.RenderBeginTag("tr")

							'
							'	Create a cell to indicate the Now Playing item and set the column width
							'
							output.AddAttribute("class", "queueViewNP")
							' This is the Now Playing indicator cell. As with QI_, the id holds
							' the 1-based absolute position, for example IND19.
							output.AddAttribute("id", "IND" & i + FirstRowIndex + 1)
							output.RenderBeginTag("td")
							output.RenderEndTag()

							output.RenderBeginTag("td")
							output.AddStyleAttribute("height", "26px")
							output.AddStyleAttribute("overflow", "hidden")
							output.RenderBeginTag("div")
							' Radio rows show "[ServiceType] StationSetting" and other rows show
							' the song title, in both cases HTML-encoded.
							If (qItem.Type And Remote.MediaItemTypeEnum.AllRadio) Then
								output.Write(System.Web.HttpUtility.HtmlEncode("[" & qItem.ServiceType & "] " & qItem.StationSetting))
							Else
								output.Write(System.Web.HttpUtility.HtmlEncode(qItem.SongOrTitle))
							End If
							output.RenderEndTag()
							output.RenderEndTag()

							' These calls close the inner row, the inner table and the row's td.
							' The outer tr is closed just after.
							output.RenderEndTag()
							output.RenderEndTag()
							output.RenderEndTag()
						End If

						output.RenderEndTag()
						output.WriteLine()

					Next
					output.RenderEndTag() 'table
			End Select
		End If

		' Page up is offered whenever the list does not start at queue index 0.
		If FirstRowIndex = 0 Then
			PageUpVisible = False
		Else
			PageUpVisible = True
		End If

		PageDownVisible = False

		' rowsAvailable is checked first so that qItems is never read when it is Nothing. Page
		' down depends on the extra item fetched at MaxRows + 1.
		If rowsAvailable AndAlso qItems.Count > MaxRows Then
			PageDownVisible = True
		End If

		' The paging bar is drawn only when at least one button is visible. Under MCE the buttons
		' sit in row 40, at columns 3, 2 and 1 for down, up and back.
		If PageDownVisible Or PageUpVisible Or PageBackVisible Then
			output.AddAttribute("cellpadding", "0")
			output.AddAttribute("cellspacing", "0")
			output.AddAttribute("border", "0")
			output.AddAttribute("width", "100%")
			output.RenderBeginTag("table")
			output.RenderBeginTag("tr")
			output.RenderBeginTag("td")
			output.AddStyleAttribute("text-align", "right")
			output.RenderBeginTag("div")
			output.WriteLine()

			If PageDownVisible Then
				output.AddAttribute("id", "PageDownCmd")
				output.AddAttribute("class", "pageDown")
				If isMCERunning Then
					output.AddAttribute("mcfocusable", "true")
					output.AddAttribute("R", "40")
					output.AddAttribute("C", "3")
					output.AddAttribute("tabIndex", "203")
					output.AddAttribute("onmouseover", "this.className='pageDown_Hover';this.focus();")
					output.AddAttribute("onmouseout", "this.className='pageDown';this.blur();")
					output.AddAttribute("onfocus", "this.className='pageDown_Hover';")
					output.AddAttribute("onblur", "this.className='pageDown';")
				Else
					output.AddAttribute("onmouseover", "this.className='pageDown_Hover';")
					output.AddAttribute("onmouseout", "this.className='pageDown';")
				End If
				' The arguments "PageDown", "PageUp" and "PageBack" match the literal cases in
				' RaisePostBackEvent.
				output.AddAttribute("onclick", "this.className='pageDown_Active';" & cs.GetPostBackEventReference(Me, "PageDown"))
				output.RenderBeginTag("div")
				output.RenderEndTag()
				output.WriteLine()

			End If
			If PageUpVisible Then
				output.AddAttribute("id", "PageUpCmd")
				output.AddAttribute("class", "pageUp")
				If isMCERunning Then
					output.AddAttribute("mcfocusable", "true")
					output.AddAttribute("R", "40")
					output.AddAttribute("C", "2")
					output.AddAttribute("tabIndex", "202")
					output.AddAttribute("onmouseover", "this.className='pageUp_Hover';this.focus();")
					output.AddAttribute("onmouseout", "this.className='pageUp';this.blur();")
					output.AddAttribute("onfocus", "this.className='pageUp_Hover';")
					output.AddAttribute("onblur", "this.className='pageUp';")
				Else
					output.AddAttribute("onmouseover", "this.className='pageUp_Hover';")
					output.AddAttribute("onmouseout", "this.className='pageUp';")
				End If
				output.AddAttribute("onclick", "this.className='pageUp_Active';" & cs.GetPostBackEventReference(Me, "PageUp"))
				output.RenderBeginTag("div")
				output.RenderEndTag()
				output.WriteLine()
			End If

			If PageBackVisible Then
				output.AddAttribute("id", "PageBackCmd")
				output.AddAttribute("class", "previousScreen")
				If isMCERunning Then
					output.AddAttribute("mcfocusable", "true")
					output.AddAttribute("R", "40")
					output.AddAttribute("C", "1")
					output.AddAttribute("tabIndex", "201")
					output.AddAttribute("onmouseover", "this.className='previousScreen_Hover';this.focus();")
					output.AddAttribute("onmouseout", "this.className='previousScreen';this.blur();")
					output.AddAttribute("onfocus", "this.className='previousScreen_Hover';")
					output.AddAttribute("onblur", "this.className='previousScreen';")
				Else
					output.AddAttribute("onmouseover", "this.className='previousScreen_Hover';")
					output.AddAttribute("onmouseout", "this.className='previousScreen';")
				End If
				output.AddAttribute("onclick", "this.className='previousScreen_Active';" & cs.GetPostBackEventReference(Me, "PageBack"))
				output.RenderBeginTag("div")
				output.RenderEndTag()
				output.WriteLine()
			End If

			' These calls close the paging div, cell, row and table.
			output.RenderEndTag()
			output.WriteLine()
			output.RenderEndTag()
			output.RenderEndTag()
			output.RenderEndTag()

		End If

		output.RenderEndTag() 'table
		output.RenderEndTag()
		output.RenderEndTag()
		output.RenderEndTag()
		output.RenderEndTag()
		output.RenderEndTag()

	End Sub

	''' <summary>
	''' Literal commands are matched first, then the prefixed commands, and then "Refresh", which
	''' changes nothing. Any other argument is taken as an on-page row index, and CInt throws if it
	''' is not numeric.
	''' </summary>
	Public Overloads Sub RaisePostBackEvent(ByVal eventArgument As String) Implements System.Web.UI.IPostBackEventHandler.RaisePostBackEvent

		Select Case eventArgument
			Case "PageUp"
				' Page up is clamped at zero. For example, FirstRowIndex 5 with MaxRows 8 gives
				' -3, which becomes 0.
				FirstRowIndex -= MaxRows
				If FirstRowIndex < 0 Then FirstRowIndex = 0
				OnPageUp(EventArgs.Empty)
			Case "PageDown"
				' Page down is not clamped here. In list view PreRender pulls it back. For
				' example, with 20 items and MaxRows 8, 8 becomes 16, and PreRender then sets 12
				' so the last page is full.
				FirstRowIndex += MaxRows
				OnPageDown(EventArgs.Empty)
			Case "PageBack"
				Dim e As New MusicControlEventArgs
				' SelectionType must be read before MoveToPreviousPage resets it to ByItem. Back
				' from list view asks the handler to go home, while back from detail view returns
				' to the list.
				If SelectionType = Remote.MediaLibrarySelectionEnum.ByItem Then
					e.ReturnToHomePage = True
				End If
				PageBackVisible = False
				MoveToPreviousPage()
				OnPageBack(e)
			Case Else
				' The text after the first underscore is an on-page index and is made absolute
				' with FirstRowIndex. For example, "Delete_3" with FirstRowIndex 16 deletes item
				' 19.
				If eventArgument.StartsWith("Delete_") Then
					DeleteItem(CInt(eventArgument.Substring(eventArgument.IndexOf("_"c) + 1)) + FirstRowIndex)
				ElseIf eventArgument.StartsWith("MoveUp_") Then
					MoveItem(True, CInt(eventArgument.Substring(eventArgument.IndexOf("_"c) + 1)) + FirstRowIndex)
				ElseIf eventArgument.StartsWith("MoveDown_") Then
					MoveItem(False, CInt(eventArgument.Substring(eventArgument.IndexOf("_"c) + 1)) + FirstRowIndex)
				ElseIf eventArgument.StartsWith("Refresh") Then
					Exit Sub
				Else
					' A row click shows the back button, switches to detail view, and then raises
					' Click.
					PageBackVisible = True
					UpdateSelection(eventArgument)
					OnClick(EventArgs.Empty)
				End If
		End Select
	End Sub

	Sub MoveItem(ByVal up As Boolean, ByVal index As Integer)
		Try
			Dim iMQ As Remote.iMusicQueue = Activator.GetObject(GetType(Remote.iMediaLibrary), "http://" & machineName & ":" & httpChannel & "/RemoteMusicQueueObject.soap")
		Catch ex As System.Exception
		End Try
	End Sub

	''' <summary>
	''' Asks the queue service to jump to the item at DetailedItemIndex. Every exception, including
	''' the one from an unset SourceID, is swallowed.
	''' </summary>
	Sub PlayItem()
		Try
			Dim iMQ As Remote.iMusicQueue = Activator.GetObject(GetType(Remote.iMediaLibrary), "http://" & machineName & ":" & httpChannel & "/RemoteMusicQueueObject.soap")
			'  Move to the queue item to start playing
			iMQ.MQMoveToItem(SourceID, DetailedItemIndex)
		Catch ex As System.Exception
		End Try
	End Sub

	''' <summary>
	''' Deletes the item at an absolute queue index. Unlike the other helpers, it passes failures on
	''' to its caller.
	''' </summary>
	Private Sub DeleteItem(ByVal index As Integer)

		Try
			Dim iMQ As Remote.iMusicQueue = Activator.GetObject(GetType(Remote.iMediaLibrary), "http://" & machineName & ":" & httpChannel & "/RemoteMusicQueueObject.soap")
			iMQ.MQDeleteItem(SourceID, index)
		Catch ex As System.Exception
			Throw
		End Try

	End Sub

	''' <summary>
	''' Deletes the item shown in detail view. It then keeps DetailedItemIndex on a remaining item,
	''' for example 5 items, delete index 4, gives min(4, 3) = 3. If the queue becomes empty it
	''' returns to the list. Exceptions are swallowed.
	''' </summary>
	Sub DeleteItem()

		Try
			Dim iMQ As Remote.iMusicQueue = Activator.GetObject(GetType(Remote.iMediaLibrary), "http://" & machineName & ":" & httpChannel & "/RemoteMusicQueueObject.soap")
			iMQ.MQDeleteItem(SourceID, DetailedItemIndex)
			Dim tItems As Integer = iMQ.MQTotalItems(SourceID)
			If tItems > 0 Then
				DetailedItemIndex = Math.Min(DetailedItemIndex, tItems - 1)
				FirstRowIndex = Math.Min(FirstRowIndex, DetailedItemIndex)
			Else
				MoveToPreviousPage()
			End If
		Catch ex As System.Exception
		End Try

	End Sub

	''' <summary>
	''' Stops the player before clearing the queue. Both proxies use the same machine and port with
	''' different object URIs. Both indexes are then reset to the top.
	''' </summary>
	Sub DeleteAllItems()
		Try
			Dim iMP As Remote.iMusicPlayer
			Dim iMQ As Remote.iMusicQueue = Activator.GetObject(GetType(Remote.iMusicQueue), "http://" & machineName & ":" & httpChannel & "/RemoteMusicQueueObject.soap")
			iMP = Activator.GetObject(GetType(Remote.iMusicPlayer), "http://" & machineName & ":" & httpChannel & "/RemoteMusicPlayerObject.soap")
			iMP.MPStop(SourceID)
			iMQ.MQClearItems(SourceID)
			Dim tItems As Integer = 0
			DetailedItemIndex = 0
			FirstRowIndex = 0
		Catch ex As System.Exception
		End Try

	End Sub

	''' <summary>
	''' Returns to list view at the page saved by UpdateSelection.
	''' </summary>
	Public Sub MoveToPreviousPage()
		SelectionType = Remote.MediaLibrarySelectionEnum.ByItem
		FirstRowIndex = RowIndexLevel1
	End Sub

	''' <summary>
	''' The overridable On* methods let a subclass act before the event is raised or suppress it.
	''' </summary>
	Protected Overridable Sub OnClick(ByVal e As EventArgs)
		RaiseEvent Click(Me, e)
	End Sub

	Protected Overridable Sub OnPageDown(ByVal e As EventArgs)
		RaiseEvent PageDown(Me, e)
	End Sub

	Protected Overridable Sub OnPageUp(ByVal e As EventArgs)
		RaiseEvent PageUp(Me, e)
	End Sub

	Protected Overridable Sub OnPageBack(ByVal e As MusicControlEventArgs)
		RaiseEvent PageBack(Me, e)
	End Sub

	''' <summary>
	''' The argument is an on-page row index. For example, "2" with FirstRowIndex 16 sets
	''' DetailedItemIndex 18 and saves 16 in RowIndexLevel1. The absolute index must be computed
	''' before FirstRowIndex is reset to 0.
	''' </summary>
	Public Sub UpdateSelection(ByVal eventArgument As String)

		SelectionType = Remote.MediaLibrarySelectionEnum.ByItemDetail
		DetailedItemIndex = CInt(eventArgument) + FirstRowIndex
		RowIndexLevel1 = FirstRowIndex
		FirstRowIndex = 0

	End Sub

	''' <summary>
	''' For example, ScreenHeight 1000 gives lHeight 700, aHeight max(200, 301) = 301, cHeight 700 -
	''' 301 - 37 = 362, and 362 \ 35 = 10 rows. The "/" results are Doubles converted back to
	''' Integer on assignment.
	''' </summary>
	Public Function CalculateRows() As Integer

		Dim lHeight As Integer
		Dim cHeight As Integer
		Dim aHeight As Integer

		lHeight = ScreenHeight * 70 / 100		' 70% of screen
		aHeight = Math.Max(AlbumHeaderImageSize, lHeight * 43 / 100)
		cHeight = lHeight - aHeight - 37
		Return cHeight \ (35) - 0

	End Function

	''' <summary>
	''' Turns seconds into "m:ss", or into "h:mm:ss" when there are hours, with days folded into
	''' hours. For example, 205 gives "3:25" and 3725 gives "1:02:05". Zero gives "".
	''' </summary>
	Public Function CalcTime(ByVal time As Integer) As String

		Dim hours As Integer
		Dim minutes As Integer
		Dim seconds As Integer
		Dim tp As TimeSpan

		If time = 0 Then Return ""

		' A TimeSpan tick is 100 ns, so one second is 10,000,000 ticks.
		tp = New TimeSpan(time * 10000000L)
		hours = tp.Days * 24 + tp.Hours
		minutes = tp.Minutes
		seconds = tp.Seconds
		' A nonzero hour count is treated as True.
		If hours Then
			Return hours.ToString & ":" & minutes.ToString("00") & ":" & seconds.ToString("00")
		Else
			Return minutes & ":" & seconds.ToString("00")
		End If

	End Function

	''' <summary>
	''' Runs before Render, and only in list view. It sizes the page, centres on the now-playing
	''' item once, and then clamps FirstRowIndex into the queue.
	''' </summary>
	Private Sub MusicQueue_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender

		Dim iMQ As Remote.iMusicQueue
		Dim QueueCount As Integer
		Dim nowPlayingItemID As Integer

		'	Determine MaxRows based on page size
		If SelectionType = Remote.MediaLibrarySelectionEnum.ByItem Then

			'Set iMQ to service selected by user and get number of items in Queue
			iMQ = Activator.GetObject(GetType(Remote.iMusicQueue), "http://" & machineName & ":" & httpChannel & "/RemoteMusicQueueObject.soap")

			MaxRows = CalculateRows()
			' The returned value is used directly as a queue position for centring.
			nowPlayingItemID = iMQ.MQGetCurrentItemID(SourceID)
			QueueCount = iMQ.MQTotalItems(SourceID)

			If ViewNowPlaying Then
				ViewNowPlaying = False
				' For example, a now-playing value of 10 with MaxRows 8 gives FirstRowIndex 6.
				FirstRowIndex = nowPlayingItemID - (MaxRows / 2)
			End If

			' This keeps the last page full. For example, 12 items with FirstRowIndex 6 and
			' MaxRows 8 gives 6 + 8 > 12, so FirstRowIndex becomes 4.
			If FirstRowIndex + MaxRows > QueueCount Then
				FirstRowIndex = QueueCount - MaxRows
			End If

			' A queue shorter than a page makes QueueCount - MaxRows negative, so the list starts
			' at 0.
			If FirstRowIndex < 0 Then
				FirstRowIndex = 0
			End If

		End If

	End Sub

End Class
