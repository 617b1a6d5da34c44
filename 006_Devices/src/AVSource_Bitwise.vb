' Binds an AV source to one Bitwise BCX controller, selected by the MAC address kept in the
' persisted BCX_ID string property. Init subscribes to the global Bitwise service's device-added
' event and starts discovery. Each announced controller whose MAC equals BCX_ID becomes the bound
' device; SetBCXDevice can also bind one directly and record its MAC. Macro and user-variable
' calls are forwarded to the service for the bound controller and do nothing while the service or
' device is missing. Close saves the event manager's configuration and detaches the handler.
Imports System.ComponentModel

Public Class AVSource_Bitwise
    Inherits Devices.AVMatrixSwitch.AVSource_Browser

    ''' <summary>
    ''' Persisted MAC address of the controller to bind. It is compared against each discovered
    ''' controller and overwritten by SetBCXDevice.
    ''' </summary>
    Public BCXID As New Devices.BaseObjects.PropertyString(Me, "BCX_ID", "", Devices.BaseObjects.ReadWritePropertyEnum.ReadWriteProperty)

    ''' <summary>
    ''' Stays Nothing until discovery reports a matching controller or SetBCXDevice is called; every
    ''' forwarding method below checks it before use.
    ''' </summary>
    Private BcxDevice As Remote.Bitwise.BCX = Nothing

    Sub New(ByVal Parent As Devices.BaseObjects.BaseObject)
        MyBase.New(Parent)
    End Sub


#Region "Properties"
    ''' <summary>
    ''' Both accessors read the application globals on every access, so either can return Nothing,
    ''' which each caller tests first.
    ''' </summary>
    Private ReadOnly Property bwm() As BitwiseEventManager
        Get
            Return ApplicationGlobals.Globals.glbBitwiseEventMgr
        End Get
    End Property

    Private ReadOnly Property bSvc() As BitwiseService
        Get
            Return ApplicationGlobals.Globals.glbBitwiseSvc
        End Get
    End Property

#End Region

#Region "Initialization"
    Public Overrides Sub Init()
        MyBase.Init()

        If bSvc IsNot Nothing Then
            ' The handler is attached before Discover so controllers found by this discovery are
            ' matched. Any handler from an earlier Init call is removed first.
            RemoveHandler bSvc.BCXDeviceAddedEvent, AddressOf BCXDeviceAddedEventHandler
            AddHandler bSvc.BCXDeviceAddedEvent, AddressOf BCXDeviceAddedEventHandler
            bSvc.Discover()
        End If

    End Sub

    Public Overrides Sub Close()
        ' The configuration is saved whenever the global manager exists. The handler is then
        ' removed so that later discoveries no longer rebind this closed source.
        If bwm IsNot Nothing Then bwm.SaveConfig()
        If bSvc IsNot Nothing Then RemoveHandler bSvc.BCXDeviceAddedEvent, AddressOf BCXDeviceAddedEventHandler
        MyBase.Close()
    End Sub

#End Region

#Region "Bitwise Interface"

    Public Sub Discover()
        If bSvc IsNot Nothing Then
            bSvc.Discover()
        End If
    End Sub

    Private Sub BCXDeviceAddedEventHandler(ByVal sender As Remote.Bitwise.BCX)
        ' Exact, case-sensitive string comparison: a MAC reported in another letter case or format
        ' than the stored ID does not match, and the previous binding is kept.
        If (sender.MACAddress.CompareTo(BCXID.Value) = 0) Then
            BcxDevice = sender
        End If
    End Sub

    Public ReadOnly Property GetBitwiseEventManager() As BitwiseEventManager
        Get
            Return bwm
        End Get
    End Property

    ''' <summary>
    ''' Passing Nothing unbinds the device but leaves BCXID unchanged, so a later discovery of that
    ''' controller binds it again.
    ''' </summary>
    Public Sub SetBCXDevice(ByVal Bcx As Remote.Bitwise.BCX)
        BcxDevice = Bcx
        If Bcx IsNot Nothing Then
            BCXID.Value = Bcx.MACAddress
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing, not an empty list, when the service is absent.
    ''' </summary>
    Public Function GetDeviceList() As List(Of Remote.Bitwise.BCX)
        If bSvc IsNot Nothing Then
            Return bSvc.GetAvailableBCX()
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the bound controller's macros, or Nothing when either the service or the controller
    ''' is unavailable.
    ''' </summary>
    Public Function GetMacroList() As ArrayList
        If bSvc IsNot Nothing Then
            If BcxDevice IsNot Nothing Then
                Return BcxDevice.Macros
            End If
        End If
        Return Nothing
    End Function

    Public Sub ExecuteMacro(ByVal MacroID As Integer)
        If bSvc IsNot Nothing Then
            If BcxDevice IsNot Nothing Then
                ' Service failures are logged and swallowed, so the caller receives no error.
                Try
                    bSvc.ExecuteMacro(BcxDevice, MacroID)
                Catch ex As Exception
                    ApplicationGlobals.Globals.Log(ex.ToString)
                End Try
            End If
        End If
    End Sub

    Public Sub SetUserVariable(ByVal VarIndex As Integer, ByVal Value As Integer)
        If bSvc IsNot Nothing Then
            If BcxDevice IsNot Nothing Then
                Try
                    bSvc.SetUserVariable(BcxDevice, VarIndex, Value)
                Catch ex As Exception
                    ApplicationGlobals.Globals.Log(ex.ToString)
                End Try
            End If
        End If
    End Sub

    Public Function GetUserVariable(ByVal VarIndex As Integer) As Integer
        If bSvc IsNot Nothing Then
            If BcxDevice IsNot Nothing Then
                Try
                    Return bSvc.GetUserVariable(BcxDevice, VarIndex)
                Catch ex As Exception
                    ApplicationGlobals.Globals.Log(ex.ToString)
                End Try
            End If
        End If
        ' -1 is returned when the service or controller is missing, or when the read throws.
        Return -1
    End Function


#End Region

End Class
