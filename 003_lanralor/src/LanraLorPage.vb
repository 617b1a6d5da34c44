Imports System.Collections
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Imports Remote

Imports DordaLix.Config
#Region "Page Variables Classes"
''' <summary>
''' Each variable registers itself with the manager as it is constructed. Names must be unique,
''' because SortedList.Add throws ArgumentException on a duplicate key.
''' </summary>
Public Class PageVariable
    Public Name As String
    Public Value As Object
    Public DefaultValue As Object
    ' Create a new global "StateVariable" structure for each client variable that we want to manage.
    Public Sub New(ByVal PVManager As PageVariableManager, ByVal Name As String, ByVal DefaultValue As Object)
        Me.Name = Name
        Me.DefaultValue = DefaultValue
        Value = DefaultValue
        PVManager.Add(Me) ' add this state variable to the state variable manager
    End Sub
End Class
''' <summary>
''' Each variable is kept in three places: its Value here, a session entry "PV_" &amp; name, and a
''' hidden field name &amp; "HF".
''' </summary>
Public Class PageVariableManager
    ' Allow state variables to be accessed in a manner that is semantically similar to a session variable.
    ' Note that the variables are stored in the client, not in the server.
    Dim List As New SortedList
    Dim CurrPage As Page
    Public Sub New(ByVal page As Page)
        ' construct a new PageVariableManager object based on the specified "page".
        CurrPage = page
    End Sub

    Public Sub Add(ByVal pv As PageVariable)
        ' This routine adds the variable specified in "pv" to the internal "List".
        ' Typically, this routine is called from the constructor of the PageVariable class. 
        List.Add(pv.Name, pv)
    End Sub

    ''' <summary>
    ''' Hidden fields must exist before postback data is loaded, so this has to run during init. A
    ''' page without a "pageVars" UpdatePanel fails here with a null reference.
    ''' </summary>
    Public Sub CreateItems()
        ' This routine must be called during Page_Init.
        ' It adds client-hosted page variables to the page that
        ' contains this object in a previously created UpdatePanel named "PageVars".
        Dim pnl As UpdatePanel = CurrPage.FindControl("pageVars")
        For Each pv As PageVariable In List.Values
            Dim hf As New HiddenField
            With hf
                .ID = pv.Name & "HF"
                ' A Nothing default leaves the hidden field empty.
                If Not pv.DefaultValue Is Nothing Then
                    .Value = pv.DefaultValue
                End If
            End With
            pnl.ContentTemplateContainer.Controls.Add(hf)
        Next
    End Sub

    Public Sub LoadFromSession()
        ' This routine must be called during Page_Load.
        ' It loads the page variables that we are managing from the session cache (server).
        ' It does this by copying the values of the page variables that are stored as session variables.
        For Each pv As PageVariable In List.Values
            ' On a first request a stored session value overrides the default.
            If CurrPage.Session("PV_" & pv.Name) IsNot Nothing Then
                pv.Value = CurrPage.Session("PV_" & pv.Name)
                If pv.Value IsNot Nothing Then
                    Dim hf As HiddenField = CurrPage.FindControl(pv.Name & "HF")
                    hf.Value = pv.Value
                End If
            End If
        Next
    End Sub

    Public Sub LoadFromPostback()
        ' This routine must be called during Page_Load (during postbacks only).
        ' It loads the page variables that we are managing from the current web page (client).
        ' It does this by copying the values of the page variables that are stored as controls on the current web page.
        For Each pv As PageVariable In List.Values
            ' After a postback, Value holds the posted string, not the default's type. The
            ' property getters convert it back.
            Dim hf As HiddenField = CurrPage.Form.FindControl(pv.Name & "HF")
            If Not hf Is Nothing Then
                CurrPage.Session("PV_" & pv.Name) = hf.Value
                pv.Value = hf.Value
            ElseIf Not pv.Value Is Nothing Then
                CurrPage.Session("PV_" & pv.Name) = pv.Value
            End If
        Next
    End Sub

    ''' <summary>
    ''' Unknown names read as Nothing, and writes to them are ignored.
    ''' </summary>
    Default Public Property Item(ByVal name As String) As Object
        Get
            If List.Contains(name) Then
                Return DirectCast(List.Item(name), PageVariable).Value
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As Object)
            If List.Contains(name) Then
                Dim pv As PageVariable = List.Item(name)
                pv.Value = value ' set the .Value property of the internal List
                ' The session is updated even for Nothing, but the hidden field only for
                ' non-Nothing values.
                CurrPage.Session("PV_" & name) = value ' set the corresponding session variable
                If Not value Is Nothing Then
                    Dim hf As HiddenField = CurrPage.FindControl(name & "HF")
                    hf.Value = value
                End If
            End If
        End Set
    End Property
End Class
#End Region

Public Class LanraLorPage
    Inherits Page

    ''' <summary>
    ''' Instance fields initialize in declaration order, so the manager must be declared before
    ''' PageVars registers with it.
    ''' </summary>
    Public PageVarMgr As New PageVariableManager(Me)
    Private PageVars() As PageVariable = { _
        New PageVariable(PageVarMgr, "cookiesLoaded", 0), _
        New PageVariable(PageVarMgr, "currentZone", 0), _
        New PageVariable(PageVarMgr, "currentSource", 0), _
        New PageVariable(PageVarMgr, "focus", Nothing), _
        New PageVariable(PageVarMgr, "MCEBackgroundColor", Nothing), _
        New PageVariable(PageVarMgr, "enableMCEScaling", Nothing), _
        New PageVariable(PageVarMgr, "isMCERunning", False), _
        New PageVariable(PageVarMgr, "browserWindowHeight", 0), _
        New PageVariable(PageVarMgr, "browserWindowWidth", 0), _
        New PageVariable(PageVarMgr, "enableVirtualKeyboard", False), _
        New PageVariable(PageVarMgr, "config", "") _
        }

    Private _Zones As ArrayList
    Private _ZoneGroups As ArrayList
    Private _Sources As ArrayList
    Private _sys As New LanraLorSvc1
    Private _status As Remote.AppStatus = Nothing
    Private _config As Specialized.NameValueCollection = Nothing

    ''' <summary>
    ''' Lookup order is the device section entry, then appSettings, then Nothing. As the default
    ''' property, Me("x") on a page reads from here.
    ''' </summary>
    Default Public ReadOnly Property BrowserAppSettings(ByVal name As String) As Object
        Get
            Dim config As Specialized.NameValueCollection = BrowserDeviceConfig()
            If Not config Is Nothing Then
                Dim value As Object = config.Item(name)
                If value Is Nothing Then value = Web.Configuration.WebConfigurationManager.AppSettings(name)
                Return value
            ElseIf Not Web.Configuration.WebConfigurationManager.AppSettings(name) Is Nothing Then
                Return Web.Configuration.WebConfigurationManager.AppSettings(name)
            End If
            Return Nothing
        End Get
    End Property

    Private Function BrowserDeviceConfig() As Specialized.NameValueCollection
        ' Get the app settings section.
        Try

            ' Load the config (if not already loaded)
            If _config Is Nothing Then
                ' Reads the section named by the "config" page variable. A failed read or a
                ' section that is not a NameValueCollection is caught below and yields Nothing, so
                ' callers fall back to appSettings.
                Return CType(Web.Configuration.WebConfigurationManager.GetSection("BrowserDevices/" & PageVarMgr("config")), Specialized.NameValueCollection)
            Else
                Return _config
            End If
        Catch ex As Exception
            ' cannot load device config
        End Try
        Return Nothing
    End Function
    Public Property BrowserConfig() As String
        Get
            Return CStr(PageVarMgr("config"))
        End Get
        Set(ByVal value As String)
            PageVarMgr("config") = value
            ' Dropping the cached section makes the next read use the new device name.
            _config = Nothing
        End Set
    End Property

    Public Property cookiesLoaded() As Boolean
        Get
            ' Value may be the Integer default or a posted string such as "0" or "True"; VB
            ' conversion accepts both.
            Return PageVarMgr("cookiesLoaded")
        End Get
        Set(ByVal value As Boolean)
            PageVarMgr("cookiesLoaded") = value
        End Set
    End Property
    Public Property enableVirtualKeyboard() As Boolean
        Get
            Return PageVarMgr("enableVirtualKeyboard")
        End Get
        Set(ByVal value As Boolean)
            PageVarMgr("enableVirtualKeyboard") = value
        End Set
    End Property
    Public Property BrowserWindowHeight() As Integer
        Get
            Return PageVarMgr("browserWindowHeight")
        End Get
        Set(ByVal value As Integer)
            PageVarMgr("browserWindowHeight") = value
        End Set
    End Property
    Public Property BrowserWindowWidth() As Integer
        Get
            Return PageVarMgr("browserWindowWidth")
        End Get
        Set(ByVal value As Integer)
            PageVarMgr("browserWindowWidth") = value
        End Set
    End Property
    ''' <summary>
    ''' Only OnLoad sets this, from the EnableMCEMode setting.
    ''' </summary>
    Public ReadOnly Property IsMCERunning() As Boolean
        Get
            Return PageVarMgr("isMCERunning")
        End Get
    End Property
    Public Property SelectedZone() As Integer
        Get
            Return CInt(PageVarMgr("currentZone"))
        End Get
        Set(ByVal value As Integer)
            PageVarMgr("currentZone") = value
        End Set
    End Property
    Public Property SelectedSource() As Integer
        Get
            Return CInt(PageVarMgr("currentSource"))
        End Get
        Set(ByVal value As Integer)
            PageVarMgr("currentSource") = value
        End Set
    End Property
    ''' <summary>
    ''' An unknown zone returns Nothing, which becomes 0 in an Integer property.
    ''' </summary>
    Public ReadOnly Property SelectedZoneSource() As Integer
        Get
            If Not Zone(SelectedZone) Is Nothing Then
                Return Zone(SelectedZone).SourceID
            End If
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Loaded on first use and cached for the rest of this request, so the service is called at
    ''' most once per request.
    ''' </summary>
    Public ReadOnly Property Zones() As ArrayList
        Get
            If _Zones Is Nothing AndAlso Not Sys Is Nothing Then
                _Zones = Sys.GetZones
            End If
            Return _Zones
        End Get
    End Property
    Public ReadOnly Property ZoneGroups() As ArrayList
        Get
            If _ZoneGroups Is Nothing AndAlso Not Sys Is Nothing Then
                _ZoneGroups = Sys.GetZoneGroups
            End If
            Return _ZoneGroups
        End Get
    End Property
    ''' <summary>
    ''' Zone group IDs are shifted into the zone ID space; for example, group 3 appears as zone
    ''' 1003. Plain zone IDs must stay below 1000.
    ''' </summary>
    Const ZoneGroupIDOffset As Integer = 1000
    Private Function Convert2Zone(ByVal ZoneGroup As ZoneGroupInfo) As ZoneInfo
        Dim newZI As New ZoneInfo
        With ZoneGroup
            newZI.ID = .ID + ZoneGroupIDOffset
            newZI.Mute = .Mute
            newZI.Name = .Name
            newZI.Power = .Power
            newZI.SourceID = .SourceID
            newZI.Volume = .Volume
            newZI.MaxVolume = .MaxVolume
        End With
        Return newZI
    End Function
    Public ReadOnly Property ZoneGroup(ByVal index As Integer) As ZoneInfo
        Get
            ' For example, index 1005 is looked up as group ID 5. The result is a new ZoneInfo
            ' copy each call.
            If Not ZoneGroups Is Nothing AndAlso index >= ZoneGroupIDOffset Then
                index -= ZoneGroupIDOffset
                For Ptr As Integer = 0 To ZoneGroups.Count - 1
                    If CType(ZoneGroups(Ptr), ZoneGroupInfo).ID = index Then
                        Return Convert2Zone(CType(ZoneGroups(Ptr), ZoneGroupInfo))
                    End If
                Next
            End If
            Return Nothing
        End Get
    End Property
    Public ReadOnly Property Zone(ByVal index As Integer) As ZoneInfo
        Get
            If Not Zones Is Nothing Then
                If index >= ZoneGroupIDOffset Then
                    Return ZoneGroup(index)
                ElseIf index >= 0 And index < Zones.Count Then
                    For Ptr As Integer = 0 To Zones.Count - 1
                        If CType(Zones(Ptr), ZoneInfo).ID = index Then
                            Return CType(Zones(Ptr), ZoneInfo)
                        End If
                    Next
                End If
            End If
            Return Nothing
        End Get
    End Property
    Public ReadOnly Property Sources() As ArrayList
        Get
            If _Sources Is Nothing AndAlso Not Sys Is Nothing Then
                _Sources = Sys.GetSources
            End If
            Return _Sources
        End Get
    End Property
    ''' <summary>
    ''' Unlike Zone, sources are looked up by list position.
    ''' </summary>
    Public ReadOnly Property Source(ByVal index As Integer) As SourceInfo
        Get
            If Not Sources Is Nothing AndAlso (index >= 0 And index < Sources.Count) Then
                Return CType(Sources(index), SourceInfo)
            End If
            Return Nothing
        End Get
    End Property
    Public ReadOnly Property Sys() As LanraLorSvc1
        Get
            ' Rebuilds the service client if it has been cleared.
            If _sys Is Nothing Then _sys = New LanraLorSvc1
            Return _sys
        End Get
    End Property
    Public ReadOnly Property Status() As Remote.AppStatus
        Get
            ' Cached per request; Nothing if the service returns no status.
            If _status Is Nothing AndAlso Not Sys Is Nothing Then _status = Sys.ApplicationStatus
            Return _status
        End Get
    End Property
    Public Property FocusElementID() As String
        Get
            Return CStr(PageVarMgr("focus"))
        End Get
        Set(ByVal value As String)
            PageVarMgr("focus") = value
            ' Oops! This window cannot receive input focus on an automatic
            ' postback. This is a bug in .NET/AJAX. Doesn't seem to affect
            ' the rest of the page, though. JavaScript is used to detect
            ' AJAX page updates (beginRequest/endRequest) to set focus.
        End Set
    End Property
    Protected Overrides Sub OnInit(ByVal e As EventArgs)
        MyBase.OnInit(e)
        ' Creates the hidden fields during init so posted values can be loaded into them.
        PageVarMgr.CreateItems() ' call this routine to create the page variables
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)

        ' Load any client page variable values from corresponding session variables.
        If IsPostBack Then
            PageVarMgr.LoadFromPostback()
        Else
            PageVarMgr.LoadFromSession()
        End If

        ' This can only switch MCE mode on; nothing here switches it off.
        If Not Me("EnableMCEMode") Is Nothing AndAlso Me("EnableMCEMode") Then
            PageVarMgr("isMCERunning") = True
        End If

        ' Load cookies
        If Not cookiesLoaded Then
            ' This is the first time the page is loaded from the client (browser).
            ' Load cookies, if available...
            cookiesLoaded = True
            If Not Request.Cookies("LanraLorZone") Is Nothing Then
                ' Response.Redirect ends the request here.
                If Server.HtmlEncode(Request.Cookies("LanraLorZone").Value) = "AllZones" Then
                    Response.Redirect("~/AllZones.aspx")
                Else
                    ' A non-numeric cookie value fails the implicit Integer conversion and throws.
                    SelectedZone = Server.HtmlEncode(Request.Cookies("LanraLorZone").Value)
                End If
            End If
            If Not Request.Cookies("LanraLorConfig") Is Nothing Then
                BrowserConfig = Request.Cookies("LanraLorConfig").Value
            End If
            If Not Request.Cookies("enableVirtualKeyboard") Is Nothing Then
                Try
                    enableVirtualKeyboard = CBool(Request.Cookies("enableVirtualKeyboard").Value)
                Catch ex As Exception
                    ' ignore...
                End Try
            End If
        End If

        ' Pick up "parameters" from the query string.
        If Not Request.QueryString("zone") Is Nothing Then
            ' The query string overrides the cookie, and CInt throws on a non-numeric value.
            SelectedZone = CInt(Request.QueryString("zone"))
        End If

        ' Set the zone cookie (it will be applied to all future page requests.)
        Response.Cookies("LanraLorZone").Expires = Now.AddDays(1000)
        Response.Cookies("LanraLorZone").Value = SelectedZone

        If Not Request.QueryString("config") Is Nothing Then
            BrowserConfig = Request.QueryString("config")
        End If

        ' Set the browser config device cookie (it will be applied to all future page requests.)
        Response.Cookies("LanraLorConfig").Expires = Now.AddDays(1000)
        Response.Cookies("LanraLorConfig").Value = BrowserConfig

        If Not Request.QueryString("keyboard") Is Nothing Then
            ' Unlike the cookie path, an unparsable value here is not caught.
            enableVirtualKeyboard = CBool(Request.QueryString("keyboard"))
        End If

        ' Set the virtual keyboard cookie (it will be applied to all future page requests.)
        Response.Cookies("enableVirtualKeyboard").Expires = Now.AddDays(1000)
        Response.Cookies("enableVirtualKeyboard").Value = enableVirtualKeyboard

        If Not Application("vendorMCEBackgroundColor") Is Nothing Then
            PageVarMgr("MCEBackgroundColor") = Application("vendorMCEBackgroundColor")
        End If

        Dim _SkipStatusCheck As Boolean = False
        ' The Wait page is exempt so it does not redirect to itself. The path is matched
        ' case-insensitively against the fixed /LanraLor/ location.
        If String.Compare(Page.Request.FilePath, "/LanraLor/Wait.aspx", True) = 0 Then _SkipStatusCheck = True
        If Not _SkipStatusCheck Then
            ' Check status of server (loading, running, searching for audio sources, unlocking, etc.)
            ' If not fully operational, wait before proceeding...
            If Status Is Nothing OrElse Not Status.Initialized Then
                ' We cannot do any real work until the SONOS system is completely initialized. Wait...
                _SkipStatusCheck = True
            End If

            ' Sends the current path so the Wait page can return to it once the system is
            ' initialized.
            If _SkipStatusCheck Then Response.Redirect("Wait.aspx?NextPage=" & Page.Request.Path)

            ' Setup is only checked when the licence is valid; an expired licence always sends to
            ' License.aspx first.
            If Status.LicenseExpired Then
                If String.Compare(Page.Request.FilePath, "/LanraLor/License.aspx", True) <> 0 Then
                    Response.Redirect("License.aspx")
                End If
            Else
                If Sys.IsAppSetupRequired AndAlso String.Compare(Page.Request.FilePath, "/LanraLor/CheckSetup.aspx", True) <> 0 Then
                    Response.Redirect("CheckSetup.aspx")
                End If
            End If
        End If

        ' Get system info
        Dim appInfo As String = " v2.80"
        ' If the version lookup fails, the fixed version text above is kept.
        Try
            appInfo = " v" & Sys.GetSystemInfo.Version
        Catch ex As Exception
            'ignore errors for now...
        End Try

        Title = "LanraLor"
        If Not Application("AppTitle") Is Nothing Then
            Title = CStr(Application("AppTitle"))
        End If
        Title &= appInfo

        ' Set background image (vendorable image)
        Dim vendorImg As HtmlImage = Me.FindControl("backgroundIMG")
        If Not vendorImg Is Nothing Then
            If Not Application("vendorBackgroundIMG") Is Nothing Then
                vendorImg.Src() = CStr(Application("vendorBackgroundIMG"))
            Else
                vendorImg.Src() = "Images/Background.jpg"
            End If
        End If

        Dim vendorIMG2 As HtmlImage = Me.FindControl("vendorWatermark")
        If Not vendorIMG2 Is Nothing Then
            If Not Me("showWatermark") Is Nothing Then
                If CBool(Me("showWatermark")) Then
                    If Not Application("vendorWatermarkIMG") Is Nothing Then
                        vendorIMG2.Src() = CStr(Application("vendorWatermarkIMG"))
                    Else
                        vendorIMG2.Src() = "Images/Watermark.png"
                    End If
                    Dim VendorURL As String
                    If Not Application("vendorURL") Is Nothing Then
                        VendorURL = CStr(Application("vendorURL"))
                    Else
                        VendorURL = "http://www.vendor.example"
                    End If
                    If Not vendorIMG2.Attributes("url") Is Nothing Then
                        vendorIMG2.Attributes("url") = VendorURL
                    Else
                        vendorIMG2.Attributes.Add("url", VendorURL)
                    End If
                    If Not Application("enableVendorURL") Then vendorIMG2.Attributes("enabled") = "false"
                Else
                    vendorIMG2.Visible = False
                End If
            End If
        End If

        ' Reaching here with the flag set means this is the Wait page; every other skip case has
        ' already redirected.
        If Not _SkipStatusCheck Then
            vendorIMG2 = Me.FindControl("vendorWatermarkNFRStamp")
            If Not vendorIMG2 Is Nothing And Not Status Is Nothing Then
                ' Clearing display shows the stamp, which is otherwise left at its default
                ' display.
                If Status.LicenseType = LicenseTypeEnum.NotForResale Then vendorIMG2.Style("display") = ""
            End If
        End If

        If Not Me("enableMCEScaling") Is Nothing AndAlso Me("enableMCEScaling") Then
            PageVarMgr("enableMCEScaling") = True
        End If

        ' The trace console is only added when a "pageVars" panel exists.
        If Not Me("debugJScript") Is Nothing AndAlso Me("debugJScript") Then
            ' Add "TraceConsole" Control to display trace messages
            Dim tc As New HtmlTextArea
            Dim pnl As UpdatePanel = Page.FindControl("pageVars")
            If Not pnl Is Nothing Then
                pnl.ContentTemplateContainer.Controls.Add(tc)
                With tc
                    .ID = "TraceConsole"
                    .Rows = 10
                    .Cols = 50
                    .Style("position") = "absolute"
                    .Style("right") = "0px"
                    .Style("top") = "0px"
                    .Style("z-index") = "1000"
                End With
            End If
        End If

        ' Runs last so derived Page_Load handlers see the loaded variables and cookies.
        MyBase.OnLoad(e)
    End Sub
    ''' <summary>
    ''' The control is late-bound and must expose a Style collection. Setting display to "" returns
    ''' it to its stylesheet default.
    ''' </summary>
    Public Sub DisplayControl(ByVal control As Object, ByVal Show As Boolean)
        If Show Then
            control.Style("display") = ""
        Else
            control.Style("display") = "none"
        End If
    End Sub
End Class
