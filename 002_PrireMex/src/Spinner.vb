Imports System.ComponentModel
Imports System.Web.UI

' Spinner
''' <summary>
''' Shows one of a list of SpinnerItems with a previous and a next arrow; a click on an arrow
''' posts back and moves the selection, wrapping at either end.
''' </summary>
<ToolboxData("<{0}:Spinner runat=server></{0}:Spinner>")> _
Public Class Spinner
    Inherits Web.UI.Control
    Implements System.Web.UI.INamingContainer
    Implements System.Web.UI.IPostBackEventHandler

    ''' <summary>
    ''' Raised only from RaisePostBackEvent, after a "prev" or "next" click has already stored the
    ''' new SelectedIndex, so a handler reads the new selection. An empty list or any other argument
    ''' raises nothing.
    ''' </summary>
    Public Event SpinnerIndexChanged(ByVal sender As Object, ByVal e As EventArgs)

    ''' <summary>
    ''' The items, Nothing until the first AddSpinnerItem.
    ''' </summary>
    <Browsable(False)> _
    Public ReadOnly Property SpinnerItems() As ArrayList
        Get
            ' The list is kept in ViewState, so it and every SpinnerItem in it must survive
            ' view-state serialization. Items added on the first request are still there on later
            ' postbacks without being added again.
            Return ViewState("SpinnerItems")
        End Get
    End Property

    Public Sub AddSpinnerItem(ByVal ItemText As String, ByVal ItemValue As Object)
        ' The list is created on the first add, which is why SpinnerItems stays Nothing until
        ' then.
        If ViewState("SpinnerItems") Is Nothing Then ViewState("SpinnerItems") = New ArrayList
        SpinnerItems.Add(New SpinnerItem(ItemText, ItemValue))
    End Sub

    <Category("Behavior"), Bindable(True)> _
    Public Property SelectedIndex() As Integer
        Get
            ' Gives 0 when nothing is stored. The setter does no range check, so SelectedValue and
            ' Render both guard against an index outside the list.
            If ViewState("SelectedIndex") IsNot Nothing Then Return CType(ViewState("SelectedIndex"), Integer)
            Return 0
        End Get
        Set(ByVal value As Integer)
            ViewState("SelectedIndex") = value
        End Set
    End Property

    ''' <summary>
    ''' The Value of the selected item, or Nothing when there is none.
    ''' </summary>
    <Browsable(False)> _
    Public ReadOnly Property SelectedValue() As Object
        Get
            ' With 3 items, a stored index of 3 or -1 gives Nothing here instead of an index
            ' error.
            If SpinnerItems Is Nothing OrElse SelectedIndex < 0 OrElse SelectedIndex >= SpinnerItems.Count Then Return Nothing
            Return CType(SpinnerItems(SelectedIndex), SpinnerItem).Value
        End Get
    End Property

    <Category("Behavior"), Bindable(True)> _
    Public Property Show() As Boolean
        Get
            ' A missing entry counts as True, so the control shows until Show is explicitly set to
            ' False.
            Return ViewState("Show") Is Nothing OrElse CType(ViewState("Show"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            ViewState("Show") = value
        End Set
    End Property

    <Category("Appearance"), Bindable(True)> _
    Public Property CssClass() As String
        Get
            Return ViewState("CssClass")
        End Get
        Set(ByVal value As String)
            ViewState("CssClass") = value
        End Set
    End Property

    Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)
        writer.AddAttribute("id", Me.ClientID)
        If Me.CssClass IsNot Nothing Then writer.AddAttribute("class", Me.CssClass)
        ' A hidden spinner is still rendered, with display:none, so its markup and client IDs are
        ' still on the page.
        If Not Me.Show Then writer.AddStyleAttribute("display", "none")
        writer.RenderBeginTag("div")
        ' Each arrow is a postback link to this control with "prev" or "next" as its argument, and
        ' that argument arrives in RaisePostBackEvent.
        writer.AddAttribute("href", Page.ClientScript.GetPostBackClientHyperlink(Me, "prev"))
        writer.RenderBeginTag("a")
        writer.Write("&lt;")
        writer.RenderEndTag()
        ' The text span gets a fixed id, the control's ClientID followed by "_Text".
        writer.AddAttribute("id", Me.ClientID & "_Text")
        writer.RenderBeginTag("span")
        ' Uses SelectedValue for its range check, so an item whose Value is Nothing also leaves
        ' the span empty. The text is HTML-encoded before it is written.
        If SelectedValue IsNot Nothing Then writer.WriteEncodedText(CType(SpinnerItems(SelectedIndex), SpinnerItem).Text)
        writer.RenderEndTag()
        writer.AddAttribute("href", Page.ClientScript.GetPostBackClientHyperlink(Me, "next"))
        writer.RenderBeginTag("a")
        writer.Write("&gt;")
        writer.RenderEndTag()
        writer.RenderEndTag()
    End Sub

    ''' <summary>
    ''' "prev" and "next" move the selection by one, wrapping round; anything else is ignored.
    ''' </summary>
    Public Sub RaisePostBackEvent(ByVal eventArgument As String) _
        Implements System.Web.UI.IPostBackEventHandler.RaisePostBackEvent
        ' Returning here keeps the Mod below from dividing by zero when the list is empty.
        If SpinnerItems Is Nothing OrElse SpinnerItems.Count = 0 Then Return
        Dim n As Integer = SpinnerItems.Count
        Select Case eventArgument
            ' Adding n keeps the dividend from going negative: at index 0 of 4 items, (0 - 1 + 4)
            ' Mod 4 = 3, the last item. VB's Mod keeps the dividend's sign, so -1 Mod 4 would give
            ' -1.
            Case "prev" : SelectedIndex = (SelectedIndex - 1 + n) Mod n
            ' At the last index of 4 items, (3 + 1) Mod 4 = 0, which wraps back to the first item.
            Case "next" : SelectedIndex = (SelectedIndex + 1) Mod n
            Case Else : Return
        End Select
        ' Reached only after one of the two cases above has stored a new index.
        RaiseEvent SpinnerIndexChanged(Me, EventArgs.Empty)
    End Sub

End Class
