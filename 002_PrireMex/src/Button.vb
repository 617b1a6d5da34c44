Imports System.ComponentModel
Imports System.Web.UI

' Button EventArgs
Public Class ButtonEventArgs
    Inherits EventArgs
    Public Sub New(ByVal eventArgument As String)
        ' Command holds the posted argument exactly as received.
        Me.Command = eventArgument
    End Sub
    Public Command As String
End Class


' Button
''' <summary>
''' Represents a Button control.
''' </summary>
<ToolboxData("<{0}:Button runat=server></{0}:Button>")> _
Public Class Button
    Inherits Web.UI.Control
    Implements System.Web.UI.INamingContainer
    Implements System.Web.UI.IPostBackEventHandler
    Implements System.Web.UI.IScriptControl
    ''' <summary>
    ''' Always raised with a ButtonEventArgs, so handlers can cast e to read Command.
    ''' </summary>
    Public Event Click(ByVal sender As Object, ByVal e As EventArgs)
    
    ''' <summary>
    ''' Determines whether the Button is visible or hidden.
    ''' </summary>
    <Category("Behavior"), Bindable(True)> _
    Public Property Show() As Boolean
        Get
            ' Unset means visible, and only an explicit False hides the Button.
            Return ViewState("Show") Is Nothing OrElse CType(ViewState("Show"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            ViewState("Show") = value
        End Set
    End Property
    
    ''' <summary>
    ''' Gets or sets the tab index of the Button.
    ''' </summary>
    <Category("Behavior"), Bindable(True)> _
    Public Property TabIndex() As Integer
        Get
            ' Zero, which is also the unset value, means Render writes no tabIndex attribute.
            If ViewState("TabIndex") IsNot Nothing Then Return CType(ViewState("TabIndex"), Integer)
            Return 0
        End Get
        Set(ByVal value As Integer)
            ViewState("TabIndex") = value
        End Set
    End Property
    
    ''' <summary>
    ''' Gets or sets R position of top of Button.
    ''' </summary>
    <Category("Behavior"), Bindable(True)> _
    Public Property R() As Integer
        Get
            If ViewState("R") IsNot Nothing Then Return CType(ViewState("R"), Integer)
            Return 0
        End Get
        Set(ByVal value As Integer)
            ViewState("R") = value
        End Set
    End Property
    
    ''' <summary>
    ''' Gets or sets C position of left of Button.
    ''' </summary>
    <Category("Behavior"), Bindable(True)> _
    Public Property C() As Integer
        Get
            If ViewState("C") IsNot Nothing Then Return CType(ViewState("C"), Integer)
            Return 0
        End Get
        Set(ByVal value As Integer)
            ViewState("C") = value
        End Set
    End Property
    
    ''' <summary>
    ''' Gets or sets the Tag of the Button.
    ''' </summary>
    <Category("Behavior"), Bindable(True)> _
    Public Property Tag() As String
        Get
            Return ViewState("Tag")
        End Get
        Set(ByVal value As String)
            ViewState("Tag") = value
        End Set
    End Property
    
    ''' <summary>
    ''' Gets or sets the Style of the Button.
    ''' </summary>
    <Category("Behavior"), Bindable(True)> _
    Public Property Style() As String
        Get
            Return ViewState("Style")
        End Get
        Set(ByVal value As String)
            ViewState("Style") = value
        End Set
    End Property
    
    ''' <summary>
    ''' Gets or sets the Title of the Button.
    ''' </summary>
    <Category("Behavior"), Browsable(True)> _
    Public Property Title() As String
        Get
            Return ViewState("Title")
        End Get
        Set(ByVal value As String)
            ViewState("Title") = value
        End Set
    End Property
    
    ''' <summary>
    ''' Gets or sets the Event Argument of the Button.
    ''' </summary>
    <Category("Behavior"), Browsable(True)> _
    Public Property EventArgument() As String
        Get
            ' When this is Nothing, the client script receives Title as its event argument
            ' instead.
            Return ViewState("EventArgument")
        End Get
        Set(ByVal value As String)
            ViewState("EventArgument") = value
        End Set
    End Property
    
    ''' <summary>
    ''' Gets or sets the Title's CssClass of the Button.
    ''' </summary>
    <Category("Appearance"), Browsable(True)> _
    Public Property TitleCssClass() As String
        Get
            Return ViewState("TitleCssClass")
        End Get
        Set(ByVal value As String)
            ViewState("TitleCssClass") = value
        End Set
    End Property
    
    ''' <summary>
    ''' Gets or sets the Type of the Button.
    ''' </summary>
    <Category("Behavior"), Bindable(True)> _
    Public Property Type() As ButtonTypeEnum
        Get
            ' Unset gives PushButton, and the client script receives the enum as its integer
            ' value.
            If ViewState("Type") IsNot Nothing Then Return CType(ViewState("Type"), ButtonTypeEnum)
            Return ButtonTypeEnum.PushButton
        End Get
        Set(ByVal value As ButtonTypeEnum)
            ViewState("Type") = value
        End Set
    End Property
    
    ''' <summary>
    ''' Gets or sets the State of the Button.
    ''' </summary>
    <Category("Behavior"), Bindable(True)> _
    Public Property State() As Boolean
        Get
            ' Unset counts as on, so OnCssClass is used until State is explicitly set to False.
            Return ViewState("State") Is Nothing OrElse CType(ViewState("State"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            ViewState("State") = value
        End Set
    End Property
    
    ''' <summary>
    ''' Gets or sets the AutoPostback of the Button.
    ''' </summary>
    <Category("Behavior"), Bindable(True)> _
    Public Property AutoPostback() As Boolean
        Get
            ' Unset means no auto postback, whereas Show, State and Enabled default to True.
            Return ViewState("AutoPostback") IsNot Nothing AndAlso CType(ViewState("AutoPostback"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            ViewState("AutoPostback") = value
        End Set
    End Property
    
    ''' <summary>
    ''' Gets or sets the Enabled property.
    ''' </summary>
    <Category("Behavior"), Bindable(True)> _
    Public Property Enabled() As Boolean
        Get
            ' Unset means enabled.
            Return ViewState("Enabled") Is Nothing OrElse CType(ViewState("Enabled"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            ViewState("Enabled") = value
        End Set
    End Property
    
    ''' <summary>
    ''' Gets or sets the DisabledCssClass of the Button.
    ''' </summary>
    <Category("Appearance"), Bindable(True)> _
    Public Property DisabledCssClass() As String
        Get
            Return ViewState("DisabledCssClass")
        End Get
        Set(ByVal value As String)
            ViewState("DisabledCssClass") = value
        End Set
    End Property
    
    ''' <summary>
    ''' Gets or sets the OnCssClass of the Button.
    ''' </summary>
    <Category("Appearance"), Bindable(True)> _
    Public Property OnCssClass() As String
        Get
            Return ViewState("OnCssClass")
        End Get
        Set(ByVal value As String)
            ViewState("OnCssClass") = value
        End Set
    End Property
    
    ''' <summary>
    ''' Gets or sets the OnHoverCssClass of the Button.
    ''' </summary>
    <Category("Appearance"), Bindable(True)> _
    Public Property OnHoverCssClass() As String
        Get
            Return ViewState("OnHoverCssClass")
        End Get
        Set(ByVal value As String)
            ViewState("OnHoverCssClass") = value
        End Set
    End Property
    
    ''' <summary>
    ''' Gets or sets the OnActiveCssClass of the Button.
    ''' </summary>
    <Category("Appearance"), Bindable(True)> _
    Public Property OnActiveCssClass() As String
        Get
            Return ViewState("OnActiveCssClass")
        End Get
        Set(ByVal value As String)
            ViewState("OnActiveCssClass") = value
        End Set
    End Property
    
    ''' <summary>
    ''' Gets or sets the OffCssClass of the Button.
    ''' </summary>
    <Category("Appearance"), Bindable(True)> _
    Public Property OffCssClass() As String
        Get
            Return ViewState("OffCssClass")
        End Get
        Set(ByVal value As String)
            ViewState("OffCssClass") = value
        End Set
    End Property
    
    ''' <summary>
    ''' Gets or sets the OffHoverCssClass of the Button.
    ''' </summary>
    <Category("Appearance"), Bindable(True)> _
    Public Property OffHoverCssClass() As String
        Get
            Return ViewState("OffHoverCssClass")
        End Get
        Set(ByVal value As String)
            ViewState("OffHoverCssClass") = value
        End Set
    End Property
    
    ''' <summary>
    ''' Gets or sets the OffActiveCssClass of the Button.
    ''' </summary>
    <Category("Appearance"), Bindable(True)> _
    Public Property OffActiveCssClass() As String
        Get
            Return ViewState("OffActiveCssClass")
        End Get
        Set(ByVal value As String)
            ViewState("OffActiveCssClass") = value
        End Set
    End Property
    
    ''' <summary>
    ''' Register the script control.
    ''' </summary>
    Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
        ' RegisterScriptControl has to happen here in PreRender, because ScriptManager rejects the
        ' RegisterScriptDescriptors call that Render makes for a control it has not registered.
        Dim sm As ScriptManager = ScriptManager.GetCurrent(Page)
        ' Render looks the ScriptManager up again without a check and depends on this throw having
        ' happened first.
        If sm Is Nothing Then Throw New InvalidOperationException("A ScriptManager is required on the page.")
        sm.RegisterScriptControl(Of Button)(Me)
        MyBase.OnPreRender(e)
    End Sub

    ''' <summary>
    ''' Render the Button to the specified HTML writer.
    ''' </summary>
    ''' <param name="writer">The HTML writer to write to.</param>
    Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)

        ' Output R and C attributes
        If Me.R <> 0 Then writer.AddAttribute("R", CType(Me.R, String))
        ' R and C are both skipped at 0, so the client cannot tell 0 apart from unset.
        If Me.C <> 0 Then writer.AddAttribute("C", CType(Me.C, String))

        ' Output TabIndex
        If Me.TabIndex <> 0 Then
            ' Every attribute queued before the outer RenderBeginTag lands on the outer div. The
            ' title div's class and id are queued after it, so they attach to the inner div
            ' instead.
            writer.AddAttribute( _
              "tabIndex", _
              CType(Me.TabIndex, String))
        End If

        ' Ouput focusable attributes
        writer.AddAttribute("mcfocusable", "true")
        ' These two are written every time, even when Enabled or Show is False.
        writer.AddAttribute("mctempunfocusable", "false")

        ' Output ID
        writer.AddAttribute("id", Me.ClientID.Replace("$"c, "_"c))

        ' Output Style attribute
        If Not String.IsNullOrEmpty(Me.Style) Then
            ' An empty Style is skipped, but an empty class string is still written below as
            ' class="".
            writer.AddAttribute("style", Me.Style)
        End If

        ' Output on/off CSS class attribute
        If Me.State Then
            ' On
            If Me.OnCssClass IsNot Nothing Then writer.AddAttribute( _
            "class", Me.OnCssClass)
        Else
            ' Off
            If Me.OffCssClass IsNot Nothing Then writer.AddAttribute( _
            "class", Me.OffCssClass)
        End If

        ' Begin tag
        writer.RenderBeginTag("div")

        ' Output title, if present
        If Me.Title IsNot Nothing Then

            ' Output title's CSS class attribute
            If Me.TitleCssClass IsNot Nothing Then writer.AddAttribute( _
            "class", Me.TitleCssClass)

            ' Output ID
            writer.AddAttribute("id", Me.ClientID + "_Title")

            ' Begin title tag
            writer.RenderBeginTag("div")

            ' Write title
            writer.Write(Me.Title)

            ' End title tag
            writer.RenderEndTag()

        End If

        ' End tag
        writer.RenderEndTag()

        ' Register Button script descriptors
        ScriptManager.GetCurrent(Me.Page). _
             RegisterScriptDescriptors(Me)

    End Sub

    ' Handle postback
    Public Sub RaisePostBackEvent(ByVal eventArgument As String) _
        Implements System.Web.UI.IPostBackEventHandler.RaisePostBackEvent
        ' Button clicked
        RaiseEvent Click(Me, New ButtonEventArgs(eventArgument))
    End Sub

    ''' <summary>
    ''' Get Button script descriptors.
    ''' </summary>
    Public Function GetScriptDescriptors() As System.Collections.Generic.IEnumerable(Of System.Web.UI.ScriptDescriptor) Implements System.Web.UI.IScriptControl.GetScriptDescriptors

        ' Create script control descriptor
        Dim sd As New ScriptControlDescriptor("DordaLixAjax.Button", Me.ClientID)

        ' Add Button properties as script descriptor properties
        sd.AddProperty("autoPostback", Me.AutoPostback)
        sd.AddProperty("clientID", Me.ClientID)
        ' This is sent as a number, so client code compares it against the enum's integer values.
        sd.AddProperty("buttonType", CType(Me.Type, Integer))
        sd.AddProperty("enabled", Me.Enabled)
        sd.AddProperty("state", CType(Me.State, Boolean))
        sd.AddProperty("visible", CType(Me.Show, Boolean))
        ' Optional values are left out of the descriptor when unset rather than sent as null.
        If Me.Tag IsNot Nothing Then sd.AddProperty("tag", Me.Tag)
        ' EventArgument takes precedence over Title, and with neither set no eventArgument is
        ' sent. For example, Title "OK" with no EventArgument sends "OK".
        If Me.EventArgument IsNot Nothing Then
            sd.AddProperty("eventArgument", Me.EventArgument)
        ElseIf Me.Title IsNot Nothing Then
            sd.AddProperty("eventArgument", Me.Title)
        End If
        If Me.DisabledCssClass IsNot Nothing Then sd.AddProperty("disabledCssClass", Me.DisabledCssClass)
        If Me.OnCssClass IsNot Nothing Then sd.AddProperty("onCssClass", Me.OnCssClass)
        If Me.OnHoverCssClass IsNot Nothing Then sd.AddProperty("onHoverCssClass", Me.OnHoverCssClass)
        If Me.OnActiveCssClass IsNot Nothing Then sd.AddProperty("onActiveCssClass", Me.OnActiveCssClass)
        If Me.OffCssClass IsNot Nothing Then sd.AddProperty("offCssClass", Me.OffCssClass)
        If Me.OffHoverCssClass IsNot Nothing Then sd.AddProperty("offHoverCssClass", Me.OffHoverCssClass)
        If Me.OffActiveCssClass IsNot Nothing Then sd.AddProperty("offActiveCssClass", Me.OffActiveCssClass)
        ' This must name the element that Render gives this id, and titleBox below must likewise
        ' match the title div's id.
        sd.AddElementProperty("button", Me.ClientID)
        ' The title element and its properties are described only under the same condition that
        ' makes Render write the title div, so the element lookup always has a target.
        If Me.Title IsNot Nothing Then
            sd.AddElementProperty("titleBox", Me.ClientID & "_Title")
            sd.AddProperty("title", Me.Title)
            If Me.TitleCssClass IsNot Nothing Then sd.AddProperty("titleCssClass", Me.TitleCssClass)
        End If

        ' Each Button produces exactly one descriptor.
        Return New ScriptControlDescriptor() {sd}

    End Function

    ''' <summary>
    ''' Get Button script references.
    ''' </summary>
    Public Function GetScriptReferences() As System.Collections.Generic.IEnumerable(Of System.Web.UI.ScriptReference) Implements System.Web.UI.IScriptControl.GetScriptReferences

        ' Create script references
        Dim sr As New ScriptReference(Me.Page.ClientScript.GetWebResourceUrl(Me.GetType(), "PrireMex.Button.js"))

        ' Return script references
        Return New ScriptReference() {sr}

    End Function

End Class
