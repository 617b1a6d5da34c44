' Edits per-zone event bindings: each of eight zone events has an enable checkbox, a BCX device
' combo, a macro combo and, for two events, a numeric variable box. Each of these controls is
' found by the event name plus a suffix. On load the form asks for the BCX devices, fills every
' device combo and wires each device combo to refill its macro combo. It then shows any events
' stored through BitwiseEvents. GetBitwiseEvents reads the controls back into new BitwiseEvent
' objects, so stored events must be set before the form loads.
Imports System.Windows.Forms
Imports Remote

Public Class AdvZoneSettings


    ''' <summary>
    ''' Names, UserVariables and EventTypes are parallel arrays: position i in each describes the
    ''' same event, and control names are built from Names(i).
    ''' </summary>
    Private Names() As String = {"AZSPowerOn", "AZSPowerOff", "AZSMuteOn", "AZSMuteOff", "AZSVolumeUp", "AZSVolumeDown", _
                                 "AZSVolumeChanged", "AZSSourceChanged"}

    ''' <summary>
    ''' True marks the events that also carry a variable ID taken from their "UDC" numeric box.
    ''' </summary>
    Private UserVariables() As Boolean = {False, False, False, False, False, False, True, True}
    Private EventTypes() As Bitwise.BitwiseEventTypeEnum = {Bitwise.BitwiseEventTypeEnum.ZoneOn, _
                                                            Bitwise.BitwiseEventTypeEnum.ZoneOff, _
                                                            Bitwise.BitwiseEventTypeEnum.MuteOn, _
                                                            Bitwise.BitwiseEventTypeEnum.MuteOff, _
                                                            Bitwise.BitwiseEventTypeEnum.VolumeUp, _
                                                            Bitwise.BitwiseEventTypeEnum.VolumeDown, _
                                                            Bitwise.BitwiseEventTypeEnum.VolumeChanged, _
                                                            Bitwise.BitwiseEventTypeEnum.SourceChanged}

    Private _Zone As Remote.ZoneSettings
    Private _VolSettings As Remote.RangeSettings
    Private BcxArray() As Bitwise.BCX
    Private BEvents As Collections.ArrayList = Nothing
    Private CT As New SetupHW.LanraLorInterface
    Private BCXUpdateTimer As System.Timers.Timer

    Public Sub New(ByVal Zone As Remote.ZoneSettings, ByVal VolumeSettings As Remote.RangeSettings)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _Zone = Zone
        _VolSettings = VolumeSettings

    End Sub

    ''' <summary>
    ''' Get rebuilds the list from the current controls; Set only stores events to be shown when the
    ''' form loads.
    ''' </summary>
    Public Property BitwiseEvents() As Collections.ArrayList
        Get
            Return GetBitwiseEvents()
        End Get
        Set(ByVal value As Collections.ArrayList)
            BEvents = value
        End Set
    End Property


    Public Function GetBitwiseEvents() As Collections.ArrayList
        Dim arr As New Collections.ArrayList

        For i As Integer = 0 To Names.Length - 1

            Dim BE As New Bitwise.BitwiseEvent
            Dim BCX As Bitwise.BCX = Nothing
            Dim Name As String = Names(i)
            BE.ZoneEventType = EventTypes(i)
            BE.ZoneOrSourceID = _Zone.ID

            With BE
                'Enabled State
                Dim cb As CheckBox = FindControl(Name & "CB")
                ' An event stays enabled only if it is checked and has a valid device and macro
                ' selected; each failed check clears Enabled, so the later steps are skipped.
                .Enabled = cb.Checked

                'BCX ID
                If .Enabled Then
                    Dim bcxcb As ComboBox = FindControl(Name & "BCXCB")
                    If bcxcb.SelectedIndex >= 0 AndAlso bcxcb.SelectedIndex < BcxArray.Length Then
                        BCX = BcxArray(bcxcb.SelectedIndex)
                        .BcxID = BCX.MACAddress
                    Else
                        .Enabled = False
                    End If
                End If

                'Macro
                If .Enabled Then
                    Dim Macrocb As ComboBox = FindControl(Name & "MacroCB")
                    ' Macro combo positions match the selected device's Macros list because
                    ' BCXSelectedChangedHandler fills the combo from that list in order; what is
                    ' stored is the macro's Index, not its position.
                    If Macrocb.SelectedIndex >= 0 And Macrocb.SelectedIndex < BCX.Macros.Count Then
                        .MacroNum = CType(BCX.Macros(Macrocb.SelectedIndex), Bitwise.BCXMacro).Index
                    Else
                        .Enabled = False
                    End If
                End If

                'User Variable
                If UserVariables(BE.ZoneEventType) Then
                    Dim SaveValue As NumericUpDown = FindControl(Name & "UDC")
                    .VarID = Convert.ToInt32(SaveValue.Value)
                End If
            End With
            arr.Add(BE)

        Next

        Return arr

    End Function

    Private Sub AdvZoneSettings_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        FixedVolEnableCB.Checked = _Zone.EnableFixedVolume
        FixedVolTB.Minimum = _VolSettings.MinValue
        FixedVolTB.Maximum = _VolSettings.MaxValue
        ' Minimum and Maximum are set before Value, so a stored level inside the volume range is
        ' accepted.
        FixedVolTB.Value = _Zone.FixedVolumeLevel

        BCXDevicesDiscoveredLbl.Text = "0"

        ' When no device list comes back, every combo stays empty and stored events are not shown.
        BcxArray = CT.GetBCXDevices()

        If Not BcxArray Is Nothing Then

            BCXDevicesDiscoveredLbl.Text = BcxArray.Length
            For Each Name As String In Names
                Dim BCXCombo As ComboBox = FindControl(Name & "BCXCB")
                BCXCombo.DisplayMember = "Name"
                BCXCombo.ValueMember = "MACAddress"
                For Each LBCX As Bitwise.BCX In BcxArray
                    BCXCombo.Items.Add(LBCX)
                Next

                Dim BCXMacroCombo As ComboBox = FindControl(Name & "MacroCB")
                BCXMacroCombo.DisplayMember = "Name"
                BCXMacroCombo.ValueMember = "Index"

                ' Attached before stored events are replayed, so that selecting a device below
                ' also fills its macro combo.
                AddHandler BCXCombo.SelectedIndexChanged, AddressOf BCXSelectedChangedHandler

            Next

            If Not BEvents Is Nothing Then
                For Each be As Bitwise.BitwiseEvent In BEvents
                    ' The event type's numeric value indexes Names and UserVariables, so the enum
                    ' values are expected to match array positions 0 to 7.
                    Dim name As String = Names(be.ZoneEventType)
                    Dim cb As CheckBox = FindControl(name & "CB")
                    cb.Checked = be.Enabled

                    Dim BcxCombo As ComboBox = FindControl(name & "BCXCB")
                    ' This must come before the macro selection: it raises SelectedIndexChanged,
                    ' which refills the macro combo that the next step indexes. An unknown MAC
                    ' gives -1, which leaves both combos unselected.
                    BcxCombo.SelectedIndex = GetBCXIndex(be.BcxID)

                    Dim BcxMacroCombo As ComboBox = FindControl(name & "MacroCB")
                    BcxMacroCombo.SelectedIndex = GetBCXMacroIndex(be.BcxID, be.MacroNum)

                    If UserVariables(be.ZoneEventType) Then
                        Dim SaveValue As NumericUpDown = FindControl(name & "UDC")
                        ' A negative VarID leaves the box at its existing value.
                        If be.VarID >= 0 Then
                            SaveValue.Value = be.VarID
                        End If
                    End If
                Next
            End If
        End If

    End Sub

    Private Sub BCXSelectedChangedHandler(ByVal Sender As ComboBox, ByVal e As EventArgs)
        ' The event name is recovered from the combo's name, e.g. "AZSMuteOnBCXCB" gives
        ' "AZSMuteOn", which then finds "AZSMuteOnMacroCB".
        Dim Name As String = Sender.Name.Substring(0, Sender.Name.IndexOf("BCXCB"))
        Dim BCXMacroCombo As ComboBox = FindControl(Name & "MacroCB")
        BCXMacroCombo.Items.Clear()
        ' With no valid device selected, the macro combo is left empty.
        If Sender.SelectedIndex >= 0 And Sender.SelectedIndex < BcxArray.Count Then
            For Each Macro As Object In BcxArray(Sender.SelectedIndex).Macros
                BCXMacroCombo.Items.Add(Macro)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns the position of the device whose MAC matches, which is also its position in every
    ''' device combo; returns -1 when there is no match.
    ''' </summary>
    Private Function GetBCXIndex(ByVal BcxID As String) As Integer
        Dim Count As Integer = 0
        For Each LBcx As Bitwise.BCX In Me.BcxArray
            If LBcx.MACAddress.CompareTo(BcxID) = 0 Then Return Count
            Count += 1
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Returns the position within the matching device's Macros list. For example, macros with
    ''' Index 3, 5 and 9 and MacroNumber 5 give 1. Returns -1 when the device or macro is absent.
    ''' </summary>
    Private Function GetBCXMacroIndex(ByVal BcxID As String, ByVal MacroNumber As Integer) As Integer
        Dim Count As Integer = 0
        For Each LBcx As Bitwise.BCX In Me.BcxArray
            If LBcx.MACAddress.CompareTo(BcxID) = 0 Then
                For Each Macro As Bitwise.BCXMacro In LBcx.Macros
                    If Macro.Index = MacroNumber Then Return Count
                    Count += 1
                Next
            End If
        Next
        Return -1
    End Function

    Private Function FindControl(ByVal Name As String) As Control

        ' Searches nested containers too and returns the first match, or Nothing when no control
        ' has that name.
        Dim ctrls() As Control = Me.Controls.Find(Name, True)
        If ctrls.Length > 0 Then Return ctrls(0)
        Return Nothing

    End Function

    Private Sub FixedVolTB_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FixedVolTB.ValueChanged
        ' Shows the current level in parentheses, e.g. "(12)".
        FixedVolLbl.Text = "(" & FixedVolTB.Value & ")"
    End Sub
End Class
