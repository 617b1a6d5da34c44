' Stand-in for the Infragistics WinForms tab control and tooltip manager (UltraWinTabControl,
' UltraWinToolTip), which can't be had here. It is built over System.Windows.Forms and has only
' the members SetupHW uses: a tab control with a column of tab headers on the left that shows one
' page at a time, and a tooltip manager over a WinForms ToolTip.
Imports System.ComponentModel
Imports System.Windows.Forms

Namespace Global.Infragistics.Win

    ''' <summary>
    ''' Only the Default value is defined in this stub, while the Infragistics ToolTipImage enum
    ''' also has values such as None, Info, Warning and Error.
    ''' </summary>
    Public Enum ToolTipImage
        [Default]
    End Enum

    ''' <summary>
    ''' Only Default is defined in this stub, while the Infragistics DefaultableBoolean also has
    ''' True and False.
    ''' </summary>
    Public Enum DefaultableBoolean
        [Default]
    End Enum

End Namespace

Namespace Global.Infragistics.Win.UltraWinToolTip

    ''' <summary>The text and title of one control's tooltip.</summary>
    Public Class UltraToolTipInfo
        Public Property ToolTipText As String
        Public Property ToolTipTitle As String

        ''' <summary>
        ''' The image and enabled arguments are ignored in this stub, while the Infragistics
        ''' UltraToolTipInfo keeps them as its ToolTipImage and Enabled settings.
        ''' </summary>
        Public Sub New(ByVal toolTipText As String, ByVal toolTipImage As ToolTipImage, ByVal toolTipTitle As String, ByVal enabled As DefaultableBoolean)
            Me.ToolTipText = toolTipText
            Me.ToolTipTitle = toolTipTitle
        End Sub
    End Class

    ''' <summary>Shows each control's tooltip text under that control's own title.</summary>
    Public Class UltraToolTipManager
        Inherits Component

        Private ReadOnly Tip As New ToolTip()
        Private ReadOnly Titles As New Dictionary(Of Control, String)

        Public Sub New(ByVal container As IContainer)
            container.Add(Me)
            AddHandler Tip.Popup, AddressOf Tip_Popup
        End Sub

        Public Sub SetUltraToolTip(ByVal control As Control, ByVal info As UltraToolTipInfo)
            Titles(control) = If(info.ToolTipTitle, "")
            Tip.SetToolTip(control, info.ToolTipText)
        End Sub

        Private Sub Tip_Popup(ByVal sender As Object, ByVal e As PopupEventArgs)
            Dim title As String = Nothing
            Tip.ToolTipTitle = If(e.AssociatedControl IsNot Nothing AndAlso Titles.TryGetValue(e.AssociatedControl, title), title, "")
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then Tip.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

End Namespace

Namespace Global.Infragistics.Win.UltraWinTabControl

    ''' <summary>The page of controls that one tab shows.</summary>
    Public Class UltraTabPageControl
        Inherits Panel
    End Class

    ''' <summary>Controls shown on every tab.</summary>
    Public Class UltraTabSharedControlsPage
        Inherits Panel
    End Class

    ''' <summary>One tab: its key, header text, page and whether its header is shown.</summary>
    Public Class UltraTab
        Private _Visible As Boolean = True
        Friend Owner As UltraTabControl
        Friend ReadOnly Header As New RadioButton With {.Appearance = Appearance.Button, .AutoCheck = False, .TextAlign = System.Drawing.ContentAlignment.MiddleCenter}

        Public Property Key As String
        Public Property TabPage As UltraTabPageControl

        Public Property Text As String
            Get
                Return Header.Text
            End Get
            Set(ByVal value As String)
                Header.Text = value
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return _Visible
            End Get
            Set(ByVal value As Boolean)
                _Visible = value
                Header.Visible = value
            End Set
        End Property

        Public ReadOnly Property Index As Integer
            Get
                Return If(Owner Is Nothing, -1, Owner.Tabs.IndexOf(Me))
            End Get
        End Property
    End Class

    ''' <summary>The tabs of a tab control, by position or by key.</summary>
    Public Class UltraTabsCollection
        Private ReadOnly Owner As UltraTabControl
        Private ReadOnly List As New List(Of UltraTab)

        Friend Sub New(ByVal owner As UltraTabControl)
            Me.Owner = owner
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As UltraTab
            Get
                Return List(index)
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal key As String) As UltraTab
            Get
                Return List.Find(Function(t) String.Equals(t.Key, key, StringComparison.Ordinal))
            End Get
        End Property

        Public Function IndexOf(ByVal tab As UltraTab) As Integer
            Return List.IndexOf(tab)
        End Function

        Public Sub AddRange(ByVal tabs() As UltraTab)
            For Each tab As UltraTab In tabs
                List.Add(tab)
                Owner.AddTab(tab)
            Next
        End Sub
    End Class

    Public Class SelectedTabChangingEventArgs
        Inherits CancelEventArgs

        Public ReadOnly Property Tab As UltraTab

        Public Sub New(ByVal tab As UltraTab)
            Me.Tab = tab
        End Sub
    End Class

    Public Class SelectedTabChangedEventArgs
        Inherits EventArgs

        Public ReadOnly Property Tab As UltraTab

        Public Sub New(ByVal tab As UltraTab)
            Me.Tab = tab
        End Sub
    End Class

    Public Delegate Sub SelectedTabChangingEventHandler(ByVal sender As Object, ByVal e As SelectedTabChangingEventArgs)
    Public Delegate Sub SelectedTabChangedEventHandler(ByVal sender As Object, ByVal e As SelectedTabChangedEventArgs)

    ''' <summary>
    ''' A column of tab headers on the left and the selected tab's page beside it. Selecting a tab
    ''' (by its header or by SelectedTab) raises SelectedTabChanging, which may cancel it, then
    ''' shows the page and raises SelectedTabChanged. The first tab added is selected at EndInit.
    ''' </summary>
    Public Class UltraTabControl
        Inherits Control
        Implements ISupportInitialize

        Private Const HeaderWidth As Integer = 125
        Private Const HeaderHeight As Integer = 36
        Private _SelectedTab As UltraTab
        Private ReadOnly HeaderStrip As New FlowLayoutPanel With {.FlowDirection = FlowDirection.TopDown, .WrapContents = False, .Margin = New Padding(0)}

        Public ReadOnly Property Tabs As UltraTabsCollection
        Public Property SharedControlsPage As UltraTabSharedControlsPage

        Public Event SelectedTabChanging As SelectedTabChangingEventHandler
        Public Event SelectedTabChanged As SelectedTabChangedEventHandler

        Public Sub New()
            Tabs = New UltraTabsCollection(Me)
            Controls.Add(HeaderStrip)
        End Sub

        Public Property SelectedTab As UltraTab
            Get
                Return _SelectedTab
            End Get
            Set(ByVal value As UltraTab)
                If value Is _SelectedTab Then Return
                Dim changing As New SelectedTabChangingEventArgs(value)
                RaiseEvent SelectedTabChanging(Me, changing)
                If changing.Cancel Then Return
                _SelectedTab = value
                For i As Integer = 0 To Tabs.Count - 1
                    Dim tab As UltraTab = Tabs(i)
                    tab.Header.Checked = (tab Is value)
                    If tab.TabPage IsNot Nothing Then tab.TabPage.Visible = (tab Is value)
                Next
                PerformLayout()
                RaiseEvent SelectedTabChanged(Me, New SelectedTabChangedEventArgs(value))
            End Set
        End Property

        Public ReadOnly Property ActiveTab As UltraTab
            Get
                Return _SelectedTab
            End Get
        End Property

        Friend Sub AddTab(ByVal tab As UltraTab)
            tab.Owner = Me
            tab.Header.Size = New System.Drawing.Size(HeaderWidth - 6, HeaderHeight)
            AddHandler tab.Header.Click, Sub(sender, e) SelectedTab = tab
            HeaderStrip.Controls.Add(tab.Header)
            If tab.TabPage IsNot Nothing Then tab.TabPage.Visible = False
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            If _SelectedTab Is Nothing AndAlso Tabs.Count > 0 Then SelectedTab = Tabs(0)
        End Sub

        Protected Overrides Sub OnLayout(ByVal levent As LayoutEventArgs)
            HeaderStrip.Bounds = New System.Drawing.Rectangle(0, 0, HeaderWidth, Height)
            Dim pageBounds As New System.Drawing.Rectangle(HeaderWidth + 1, 1, Math.Max(0, Width - HeaderWidth - 2), Math.Max(0, Height - 2))
            If SharedControlsPage IsNot Nothing Then SharedControlsPage.Bounds = pageBounds
            If _SelectedTab IsNot Nothing AndAlso _SelectedTab.TabPage IsNot Nothing Then
                _SelectedTab.TabPage.Bounds = pageBounds
                _SelectedTab.TabPage.BringToFront()
            End If
            MyBase.OnLayout(levent)
        End Sub
    End Class

End Namespace
