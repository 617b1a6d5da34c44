Imports System.ComponentModel
Imports System.Web.UI
Imports System.Web.UI.WebControls

' DIALOG
<ToolboxData("<{0}:Dialog runat=server></{0}:Dialog>")> _
Public Class Dialog
    Inherits System.Web.UI.WebControls.CompositeControl
    Implements System.Web.UI.IScriptControl

    '_______________________________________________________  -- EVENTS
    Public Event Clicked(ByVal sender As Object, ByVal e As ButtonEventArgs)

    '_______________________________________________________  -- DIALOG CONTENT
    Dim _DialogContent As System.Web.UI.ITemplate = Nothing

    ''' <summary>
    ''' CreateChildControls instantiates this template, so it must be set before child controls are
    ''' built.
    ''' </summary>
    <PersistenceMode(PersistenceMode.InnerProperty), _
     Description("Template for Dialogs"), _
     Browsable(False)> _
    Public Property DialogContent() As ITemplate
        Get
            Return _DialogContent
        End Get
        Set(ByVal value As ITemplate)
            _DialogContent = value
        End Set
    End Property

    '_______________________________________________________  -- R
    ''' <summary>
    ''' Gets or sets R position of the Dialog. (ie row of table assumed).
    ''' </summary>
    <Category("Behavior"), Bindable(True)> _
    Public Property R() As Integer
        Get
            If Me.ViewState("R") IsNot Nothing Then Return CType(Me.ViewState("R"), Integer)
            Return 0
        End Get
        Set(ByVal value As Integer)
            Me.ViewState("R") = value
        End Set
    End Property

    '_______________________________________________________  -- C
    ''' <summary>
    ''' Gets or sets C position of the Dialog. (ie column of table assumed).
    ''' </summary>
    <Category("Behavior"), Bindable(True)> _
    Public Property C() As Integer
        Get
            If Me.ViewState("C") IsNot Nothing Then Return CType(Me.ViewState("C"), Integer)
            Return 0
        End Get
        Set(ByVal value As Integer)
            Me.ViewState("C") = value
        End Set
    End Property

    '_______________________________________________________  -- Title
    ''' <summary>
    ''' Gets or sets the Dialog's Title text.
    ''' </summary>
    <Category("Behavior"), Browsable(True)> _
    Public Property Title() As String
        Get
            Return Me.ViewState("Title")
        End Get
        Set(ByVal value As String)
            Me.ViewState("Title") = value
        End Set
    End Property

    '_______________________________________________________  -- TitleCssClass
    ''' <summary>
    ''' Gets or sets the Dialog's Title's CSS class.
    ''' </summary>
    <Category("Appearance"), Browsable(True)> _
    Public Property TitleCssClass() As String
        Get
            Return Me.ViewState("TitleCssClass")
        End Get
        Set(ByVal value As String)
            Me.ViewState("TitleCssClass") = value
        End Set
    End Property

    '_______________________________________________________  -- AUTO POSTBACK
    ''' <summary>
    ''' Gets or sets whether the Dialog AutoPosBacks.
    ''' </summary>
    <Category("Behavior"), Bindable(True)> _
    Public Property AutoPostback() As Boolean
        Get
            Return Me.ViewState("AutoPostback") IsNot Nothing AndAlso _
                CType(Me.ViewState("AutoPostback"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me.ViewState("AutoPostback") = value
        End Set
    End Property

    '_______________________________________________________  -- DEFAULT BUTTON
    ''' <summary>
    ''' Gets or sets the index of the default Button.
    ''' The default button is raised when the Enter key is pressed, provided
    ''' that the selection is outside of the Dialog's Button.
    ''' </summary>
    <Category("Appearance"), Bindable(True)> _
    Public Property DeafultButtonIndex() As Integer
        Get
            If Me.ViewState("DeafultButtonIndex") IsNot Nothing Then Return CType(Me.ViewState("DeafultButtonIndex"), Integer)
            Return 0
        End Get
        Set(ByVal value As Integer)
            Me.ViewState("DeafultButtonIndex") = value
        End Set
    End Property

    '_______________________________________________________  -- BUTTONS
    ''' <summary>
    ''' Gets or sets Buttons in Dialog.
    ''' </summary>
    <Category("Appearance"), Bindable(True)> _
    Public Property Buttons() As String
        Get
            ' When unset, the getter returns the string "0".
            If Me.ViewState("Buttons") IsNot Nothing Then Return CType(Me.ViewState("Buttons"), String)
            Return CType(0, String)
        End Get
        Set(ByVal value As String)
            Me.ViewState("Buttons") = value
            ' Setting Buttons is the only place ButtonList gets filled. For example, "OK,Cancel"
            ' gives {"OK", "Cancel"}, and any spaces around the commas stay in the names.
            Me.ButtonList = Me.Buttons.Split(","c)
        End Set
    End Property

    '_______________________________________________________  -- BUTTONLIST
    ''' <summary>
    ''' Gets or sets ButtonList in Dialog.
    ''' </summary>
    <Bindable(True), Browsable(False)> _
    Public Property ButtonList() As String()
        Get
            ' ButtonList is kept in ViewState so the same buttons, with the same IDs, are rebuilt
            ' on postback and the posted event can find its button. CreateChildControls and
            ' GetScriptDescriptors both read its Length, so Buttons must be set before either
            ' runs.
            Return Me.ViewState("ButtonList")
        End Get
        Set(ByVal value As String())
            Me.ViewState("ButtonList") = value
        End Set
    End Property

    '_______________________________________________________  -- FOOTER CSS CLASS
    ''' <summary>
    ''' Gets or sets the FooterCssClass of the Dialog.
    ''' </summary>
    <Category("Appearance"), Bindable(True)> _
    Public Property FooterCssClass() As String
        Get
            Return Me.ViewState("FooterCssClass")
        End Get
        Set(ByVal value As String)
            Me.ViewState("FooterCssClass") = value
        End Set
    End Property

    '_______________________________________________________  -- BUTTON TITLE CSS CLASS
    ''' <summary>
    ''' Gets or sets the ButtonTitleCssClass of the Dialog.
    ''' </summary>
    <Category("Appearance"), Bindable(True)> _
    Public Property ButtonTitleCssClass() As String
        Get
            Return Me.ViewState("ButtonTitleCssClass")
        End Get
        Set(ByVal value As String)
            Me.ViewState("ButtonTitleCssClass") = value
        End Set
    End Property

    '_______________________________________________________  -- BUTTON CSS CLASS
    ''' <summary>
    ''' Gets or sets the ButtonCssClass of the Dialog.
    ''' </summary>
    <Category("Appearance"), Bindable(True)> _
    Public Property ButtonCssClass() As String
        Get
            Return Me.ViewState("ButtonCssClass")
        End Get
        Set(ByVal value As String)
            Me.ViewState("ButtonCssClass") = value
        End Set
    End Property

    '_______________________________________________________  -- BUTTON HOVER CSS CLASS
    ''' <summary>
    ''' Gets or sets the ButtonHoverCssClass of the Dialog.
    ''' </summary>
    <Category("Appearance"), Bindable(True)> _
    Public Property ButtonHoverCssClass() As String
        Get
            Return Me.ViewState("ButtonHoverCssClass")
        End Get
        Set(ByVal value As String)
            Me.ViewState("ButtonHoverCssClass") = value
        End Set
    End Property

    '_______________________________________________________  -- BUTTON ACTIVE CSS CLASS
    ''' <summary>
    ''' Gets or sets the ButtonActiveCssClass of the Dialog.
    ''' </summary>
    <Category("Appearance"), Bindable(True)> _
    Public Property ButtonActiveCssClass() As String
        Get
            Return Me.ViewState("ButtonActiveCssClass")
        End Get
        Set(ByVal value As String)
            Me.ViewState("ButtonActiveCssClass") = value
        End Set
    End Property

    '_______________________________________________________  -- METHODS
    ''' <summary>
    ''' Create Dialog child controls.
    ''' </summary>
    Protected Overrides Sub CreateChildControls()
        ' Clear controls
        Controls.Clear()
        ' Add Template
        Dim pnl As New WebControl(HtmlTextWriterTag.Span)
        ' The template renders inside a plain WebControl, which writes a span.
        Me.DialogContent.InstantiateIn(pnl)
        ' The template is added first and the footer last, so the buttons render below the
        ' content.
        Controls.Add(pnl)
        ' Add composite controls
        Dim i As Integer
        Dim footer As New Panel()
        Dim tbl As New Table()
        Dim btn As Button
        Dim tc As TableCell
        Dim tr As New TableRow
        footer.CssClass = Me.FooterCssClass
        footer.Style.Add("width", "100%")
        footer.Controls.Add(tbl)
        ' A full-width footer holding a centred table is what centres the row of buttons.
        tbl.Attributes.Add("align", "center")
        tbl.Attributes.Add("cellpadding", "0")
        tbl.Attributes.Add("cellspacing", "0")
        ' The table has a single row, and each button gets its own cell.
        tbl.Rows.Add(tr)
        ' Add buttons
        For i = 0 To Me.ButtonList.Length - 1
            btn = New Button
            With btn
                .AutoPostback = Me.AutoPostback
                ' C runs 1, 2, 3 and so on and is never 0, so Button always renders it.
                .C = i + 1
                ' Each name becomes a child ID, so names must be unique within the Dialog. The
                ' client ids sent in GetScriptDescriptors are built from these IDs.
                .ID = Me.ButtonList(i)
                .OnActiveCssClass = Me.ButtonActiveCssClass
                .OnHoverCssClass = Me.ButtonHoverCssClass
                .OnCssClass = Me.ButtonCssClass
                ' For example, a Dialog R of 3 gives every button an R of 13.
                .R = Me.R + 10
                ' Tab order runs on from the Dialog's TabIndex: 5 gives 5, 6, 7 for three buttons.
                ' With TabIndex 0, the first button renders no tabIndex.
                .TabIndex = Me.TabIndex + i
                ' When EventArgument is not set, this name becomes the button's client event
                ' argument.
                .Title = Me.ButtonList(i)
                .TitleCssClass = Me.ButtonTitleCssClass
                .Type = ButtonTypeEnum.PushButton
            End With
            ' The handler is wired again every time the buttons are recreated, so postbacks still
            ' reach Clicked.
            AddHandler btn.Click, AddressOf DialogButtonHandler
            tc = New TableCell
            tc.Controls.Add(btn)
            tr.Controls.Add(tc)
        Next
        Controls.Add(footer)
    End Sub

    ''' <summary>
    ''' Render the dialog to the specified HTML writer.
    ''' </summary>
    ''' <param name="writer">The HTML writer to write to.</param>
    Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)

        ' Output ID attributes
        If Me.ID Is Nothing Then writer.AddAttribute("id", Me.ClientID)

        ' Add other standard attributes
        Me.AddAttributesToRender(writer)

        ' Begin tag
        writer.RenderBeginTag("div")

        ' Output title, if present
        If Me.Title IsNot Nothing Then

            ' Output title's CSS class attribute
            If Me.TitleCssClass IsNot Nothing Then writer.AddAttribute( _
            "class", Me.TitleCssClass)

            ' Output ID
            writer.AddAttribute("id", Me.ClientID & "_Title")

            ' Begin title tag
            writer.RenderBeginTag("div")

            ' Write title
            writer.Write(Me.Title)

            ' End title tag
            writer.RenderEndTag()

        End If

        ' Write children 
        Me.RenderChildren(writer)

        ' End tag
        writer.RenderEndTag()

        ' Register Dialog script descriptors
        ScriptManager.GetCurrent(Me.Page). _
             RegisterScriptDescriptors(Me)

    End Sub

    ''' <summary>
    ''' Clicked carries the Dialog as sender and passes on the button's own ButtonEventArgs
    ''' unchanged.
    ''' </summary>
    Sub DialogButtonHandler(ByVal sender As Object, ByVal e As ButtonEventArgs)
        '
        ' Dialog button clicked - pass event thru to contaning pages as if for Dialog
        '
        RaiseEvent Clicked(Me, e)
    End Sub

    ''' <summary>
    ''' Register the script control.
    ''' </summary>
    Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
        Dim sm As ScriptManager = ScriptManager.GetCurrent(Me.Page)
        If sm Is Nothing Then Throw New InvalidOperationException("A ScriptManager is required on the page.")
        ' Registering here is what allows Render to call RegisterScriptDescriptors.
        sm.RegisterScriptControl(Of Dialog)(Me)
        MyBase.OnPreRender(e)
    End Sub

    ''' <summary>
    ''' Get Dialog script descriptors.
    ''' </summary>
    Public Function GetScriptDescriptors() As System.Collections.Generic.IEnumerable(Of System.Web.UI.ScriptDescriptor) Implements System.Web.UI.IScriptControl.GetScriptDescriptors
        ' Create script control descriptor
        Dim sd As New ScriptControlDescriptor("DordaLixAjax.Dialog", Me.ClientID)
        ' Add Dialog properties as script descriptor properties
        sd.AddProperty("autoPostback", Me.AutoPostback)
        ' Every "_" becomes "$", including any inside the IDs themselves. For example, ClientID
        ' "my_Dlg" gives "my$Dlg".
        sd.AddProperty("clientID", Me.ClientID.Replace("_", "$"))
        ' Dialog buttons - by ID
        Dim i As Integer
        ' The array has one entry per button, in the same order the buttons are created.
        Dim ButtonIds(Me.ButtonList.Length - 1) As String
        For i = 0 To Me.ButtonList.Length - 1
            ' Dialog is a naming container, so each child Button's ClientID is the Dialog's
            ' ClientID, then "_", then its ID. A button named "Title" would share the title div's
            ' id.
            ButtonIds(i) = Me.ClientID + "_" + Me.ButtonList(i)
        Next
        sd.AddProperty("buttonsById", ButtonIds)
        sd.AddProperty("defaultButtonIndex", Me.DeafultButtonIndex)
        ' Return the script descriptor(s)
        Return New ScriptControlDescriptor() {sd}
    End Function

    ''' <summary>
    ''' Get Dialog script references.
    ''' </summary>
    Public Function GetScriptReferences() As System.Collections.Generic.IEnumerable(Of System.Web.UI.ScriptReference) Implements System.Web.UI.IScriptControl.GetScriptReferences
        ' Create script control reference
        Dim sr As New ScriptReference(Me.Page.ClientScript.GetWebResourceUrl(Me.GetType(), "PrireMex.Dialog.js"))
        ' Return the script reference
        Return New ScriptReference() {sr}
    End Function

End Class
