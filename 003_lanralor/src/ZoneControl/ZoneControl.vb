Imports System.ComponentModel
Imports System.Web.UI

Namespace ZoneControl

    ''' <summary>
    ''' The all-zones panel: a container the page script fills with one set of zone buttons per
    ''' zone. It tells the script which of the optional buttons (DND, lock, master, party) to draw
    ''' and whether to append the zone groups after the zones.
    ''' </summary>
    <ToolboxData("<{0}:ZoneControl runat=server></{0}:ZoneControl>")> _
    Public Class ZoneControl
        Inherits System.Web.UI.Control

        ''' <summary>
        ''' A missing ViewState entry reads as False, so this and the other flags are off until set.
        ''' Once set, they persist across postbacks through ViewState.
        ''' </summary>
        <Category("Behavior")> _
        Public Property AddZoneGroups() As Boolean
            Get
                Return ViewState("AddZoneGroups") IsNot Nothing AndAlso CType(ViewState("AddZoneGroups"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                ViewState("AddZoneGroups") = value
            End Set
        End Property

        ''' <summary>
        ''' AllZonesPage sets this from the hardware DND bit of the system capabilities.
        ''' </summary>
        <Category("Behavior")> _
        Public Property DisplayDND() As Boolean
            Get
                Return ViewState("DisplayDND") IsNot Nothing AndAlso CType(ViewState("DisplayDND"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                ViewState("DisplayDND") = value
            End Set
        End Property

        ''' <summary>
        ''' AllZonesPage sets this from the hardware keypad lock bit.
        ''' </summary>
        <Category("Behavior")> _
        Public Property DisplayLock() As Boolean
            Get
                Return ViewState("DisplayLock") IsNot Nothing AndAlso CType(ViewState("DisplayLock"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                ViewState("DisplayLock") = value
            End Set
        End Property

        ''' <summary>
        ''' AllZonesPage sets this from the hardware master mode bit.
        ''' </summary>
        <Category("Behavior")> _
        Public Property DisplayMaster() As Boolean
            Get
                Return ViewState("DisplayMaster") IsNot Nothing AndAlso CType(ViewState("DisplayMaster"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                ViewState("DisplayMaster") = value
            End Set
        End Property

        ''' <summary>
        ''' AllZonesPage sets this from the hardware party mode bit.
        ''' </summary>
        <Category("Behavior")> _
        Public Property DisplayParty() As Boolean
            Get
                Return ViewState("DisplayParty") IsNot Nothing AndAlso CType(ViewState("DisplayParty"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                ViewState("DisplayParty") = value
            End Set
        End Property

        ''' <summary>
        ''' Writes an empty div whose only payload is its attributes. Boolean.ToString gives "True"
        ''' or "False", and ToLower turns these into "true" or "false". The div has no child content
        ''' and no inner markup.
        ''' </summary>
        Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)
            writer.AddAttribute("id", Me.ClientID)
            writer.AddAttribute("class", "zoneControl")
            writer.AddAttribute("addZoneGroups", Me.AddZoneGroups.ToString.ToLower)
            writer.AddAttribute("displayDND", Me.DisplayDND.ToString.ToLower)
            writer.AddAttribute("displayLock", Me.DisplayLock.ToString.ToLower)
            writer.AddAttribute("displayMaster", Me.DisplayMaster.ToString.ToLower)
            writer.AddAttribute("displayParty", Me.DisplayParty.ToString.ToLower)
            writer.RenderBeginTag("div")
            writer.RenderEndTag()
        End Sub

    End Class

End Namespace
