Imports Globals
Imports Remote
Imports Devices.BaseObjects

Namespace AVMatrixSwitch

  Public Module MatrixInfo

#Region "Matrix Types"

    ''' <summary>
    ''' Returns the Active Matrix or Nothing if no matrix exists
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetMatrix() As AVMatrixSwitchBase

      ' Search order sets priority: the first model type with any configured object wins, and
      ' within that type the last object enumerated is returned.
      Dim foundAny As Boolean = False
      ' Declared outside the loops so it keeps the last match after each For Each; a search that
      ' finds nothing leaves it unchanged.
      Dim o As BaseObject = Nothing
      Try
        ' The lock is taken and released once per model type, so the object tree can change
        ' between searches.
        SyncLock BaseGlobals.RootObj
          For Each o In New GetObjectsByType(BaseGlobals.RootObj, "ACA-E5 Matrix")
            foundAny = True
          Next
        End SyncLock
        ' This search runs even when an E5 was found, so any C5 match replaces the E5 one; an E5
        ' is returned only when no C5 exists.
        SyncLock BaseGlobals.RootObj
          For Each o In New GetObjectsByType(BaseGlobals.RootObj, "ACA-C5 Matrix")
            foundAny = True
          Next
        End SyncLock
        ' From here on, each type is searched only while nothing has been found.
        If Not foundAny Then
          SyncLock BaseGlobals.RootObj
            For Each o In New GetObjectsByType(BaseGlobals.RootObj, "CAV66 Matrix")
              foundAny = True
            Next
          End SyncLock
        End If
        If Not foundAny Then
          SyncLock BaseGlobals.RootObj
            For Each o In New GetObjectsByType(BaseGlobals.RootObj, "CAM66 Matrix")
              foundAny = True
            Next
          End SyncLock
        End If
        If Not foundAny Then
          SyncLock BaseGlobals.RootObj
            For Each o In New GetObjectsByType(BaseGlobals.RootObj, "CAA66 Matrix")
              foundAny = True
            Next
          End SyncLock
        End If
        If Not foundAny Then
          SyncLock BaseGlobals.RootObj
            For Each o In New GetObjectsByType(BaseGlobals.RootObj, "CAS44 Matrix")
              foundAny = True
            Next
          End SyncLock
        End If
        If Not foundAny Then
          SyncLock BaseGlobals.RootObj
            For Each o In New GetObjectsByType(BaseGlobals.RootObj, "NUVO Matrix")
              foundAny = True
            Next
          End SyncLock
        End If
        If Not foundAny Then
          SyncLock BaseGlobals.RootObj
            For Each o In New GetObjectsByType(BaseGlobals.RootObj, "NUVO Essentia-E6G Matrix")
              foundAny = True
            Next
          End SyncLock
        End If
        If Not foundAny Then
          SyncLock BaseGlobals.RootObj
            For Each o In New GetObjectsByType(BaseGlobals.RootObj, "NUVO Essentia Matrix")
              foundAny = True
            Next
          End SyncLock
        End If
        If Not foundAny Then
          SyncLock BaseGlobals.RootObj
            For Each o In New GetObjectsByType(BaseGlobals.RootObj, "NUVO Simplese Matrix")
              foundAny = True
            Next
          End SyncLock
        End If
        If Not foundAny Then
          SyncLock BaseGlobals.RootObj
            For Each o In New GetObjectsByType(BaseGlobals.RootObj, "NUVO Grand Matrix")
              foundAny = True
            Next
          End SyncLock
        End If

        If Not foundAny Then
          SyncLock BaseGlobals.RootObj
            For Each o In New GetObjectsByType(BaseGlobals.RootObj, "Xantech Matrix")
              foundAny = True
            Next
          End SyncLock
        End If
        If Not foundAny Then
          SyncLock BaseGlobals.RootObj
            For Each o In New GetObjectsByType(BaseGlobals.RootObj, "MultiSource Media Player")
              foundAny = True
            Next
          End SyncLock
        End If
        If Not foundAny Then
          SyncLock BaseGlobals.RootObj
            For Each o In New GetObjectsByType(BaseGlobals.RootObj, "LanraLorXLe Matrix")
              foundAny = True
            Next
          End SyncLock
        End If
        If Not foundAny Then
          SyncLock BaseGlobals.RootObj
            For Each o In New GetObjectsByType(BaseGlobals.RootObj, "LanraLorXLi Matrix")
              foundAny = True
            Next
          End SyncLock
        End If
        If Not foundAny Then
          SyncLock BaseGlobals.RootObj
            For Each o In New GetObjectsByType(BaseGlobals.RootObj, "LanraLorDemo")
              foundAny = True
            Next
          End SyncLock
        End If
        If Not foundAny Then
          SyncLock BaseGlobals.RootObj
            For Each o In New GetObjectsByType(BaseGlobals.RootObj, "ChannelVision Aria")
              foundAny = True
            Next
          End SyncLock
        End If

        If foundAny Then
          ' Throws if the matching object is not an AVMatrixSwitchBase; the Catch below then makes
          ' the function return Nothing.
          Return CType(o, AVMatrixSwitchBase)
        End If
      Catch ex As Exception

      End Try
      ' Reached when no type matched or when a lookup or cast raised an exception, which is
      ' discarded.
      Return Nothing
    End Function

#End Region

    ''' <summary>
    ''' Visual Basic cases don't fall through, so Xantech, SendIR, None and unlisted types land in
    ''' empty branches and the function returns 0. The two count functions below behave the same
    ''' way.
    ''' </summary>
    Public Function MaxNumberOfControllers(ByVal type As MatrixTypes) As Integer
      Select Case type
        Case MatrixTypes.Aria
          Return ChannelVision_Aria.DefaultNumberOfControllers
        Case MatrixTypes.NUVO, MatrixTypes.SimplESE
          Return NUVOMatrixSwitch.DefaultNumberOfControllers
        Case MatrixTypes.NUVOEssentia_E6G, MatrixTypes.Grand
          Return NUVO_Essentia_E6G.DefaultNumberOfControllers
        Case MatrixTypes.NUVOEssentia
          Return NUVO_Essentia.DefaultNumberOfControllers
        Case MatrixTypes.CAA66
          Return Russound_CAA66.DefaultNumberOfControllers
        Case MatrixTypes.CAS44
          Return Russound_CAS44.DefaultNumberOfControllers
        Case MatrixTypes.CAM66
          Return Russound_CAM_6_6.DefaultNumberOfControllers
        Case MatrixTypes.CAV66
          Return Russound_CAV_6_6.DefaultNumberOfControllers
        ' E5 and C5 share the base class counts here and for zones per controller, but their
        ' source counts come from their own classes.
        Case MatrixTypes.E5Controller
          Return Russound_ACA_Base.DefaultNumberOfControllers
        Case MatrixTypes.C5Controller
          Return Russound_ACA_Base.DefaultNumberOfControllers
        Case MatrixTypes.Xantech
        Case MatrixTypes.SendIR
        Case MatrixTypes.None
        Case MatrixTypes.MSMP
          Return MultiSourceMediaPlayer.DefaultNumberOfControllers
        Case MatrixTypes.LanraLorDemo
          Return LanraLorDemo.DefaultNumberOfControllers
        Case MatrixTypes.LanraLorXLe
          Return LanraLorXLe.DefaultNumberOfControllers
        Case MatrixTypes.LanraLorXLi
          Return LanraLorXLi.DefaultNumberOfControllers
        Case Else

      End Select

    End Function

    ''' <summary>
    ''' Returns 0 for Xantech, SendIR, None and unlisted types.
    ''' </summary>
    Public Function NumberOfSources(ByVal type As MatrixTypes) As Integer
      Select Case type
        Case MatrixTypes.Aria
          Return ChannelVision_Aria.DefaultNumberOfSources
        Case MatrixTypes.NUVO, MatrixTypes.SimplESE
          Return NUVOMatrixSwitch.DefaultNumberOfSources
        Case MatrixTypes.NUVOEssentia_E6G, MatrixTypes.Grand
          Return NUVO_Essentia_E6G.DefaultNumberOfSources
        Case MatrixTypes.NUVOEssentia
          Return NUVO_Essentia.DefaultNumberOfSources
        Case MatrixTypes.CAA66
          Return Russound_CAA66.DefaultNumberOfSources
        Case MatrixTypes.CAS44
          Return Russound_CAS44.DefaultNumberOfSources
        Case MatrixTypes.CAM66
          Return Russound_CAM_6_6.DefaultNumberOfSources
        Case MatrixTypes.CAV66
          Return Russound_CAV_6_6.DefaultNumberOfSources
        Case MatrixTypes.E5Controller
          Return Russound_ACA_E5.DefaultNumberOfSources
        Case MatrixTypes.C5Controller
          Return Russound_ACA_C5.DefaultNumberOfSources
        Case MatrixTypes.Xantech
        Case MatrixTypes.SendIR
        Case MatrixTypes.None
        Case MatrixTypes.MSMP
          Return MultiSourceMediaPlayer.DefaultNumberOfSources
        Case MatrixTypes.LanraLorDemo
          Return LanraLorDemo.DefaultNumberOfSources
        Case MatrixTypes.LanraLorXLe
          Return LanraLorXLe.DefaultNumberOfSources
        Case MatrixTypes.LanraLorXLi
          Return LanraLorXLi.DefaultNumberOfSources
        Case Else

      End Select

    End Function

    Public Function NumberOfZonesPerController(ByVal type As MatrixTypes) As Integer
      Select Case type
        Case MatrixTypes.Aria
          Return ChannelVision_Aria.DefaultNumberOfZonesPerController
        Case MatrixTypes.NUVO, MatrixTypes.SimplESE
          Return NUVOMatrixSwitch.DefaultNumberOfZonesPerController
        Case MatrixTypes.NUVOEssentia_E6G, MatrixTypes.Grand
          Return NUVO_Essentia_E6G.DefaultNumberOfZonesPerController
        Case MatrixTypes.NUVOEssentia
          Return NUVO_Essentia.DefaultNumberOfZonesPerController
        Case MatrixTypes.CAA66
          Return Russound_CAA66.DefaultNumberOfZonesPerController
        Case MatrixTypes.CAS44
          Return Russound_CAS44.DefaultNumberOfZonesPerController
        Case MatrixTypes.CAM66
          Return Russound_CAM_6_6.DefaultNumberOfZonesPerController
        Case MatrixTypes.CAV66
          Return Russound_CAV_6_6.DefaultNumberOfZonesPerController
        Case MatrixTypes.E5Controller
          Return Russound_ACA_Base.DefaultNumberOfZonesPerController
        Case MatrixTypes.C5Controller
          Return Russound_ACA_Base.DefaultNumberOfZonesPerController
        Case MatrixTypes.Xantech
        Case MatrixTypes.SendIR
        Case MatrixTypes.None
        Case MatrixTypes.MSMP
          Return MultiSourceMediaPlayer.DefaultNumberOfZonesPerController
        Case MatrixTypes.LanraLorDemo
          Return LanraLorDemo.DefaultNumberOfZonesPerController
        Case MatrixTypes.LanraLorXLe
          Return LanraLorXLe.DefaultNumberOfZonesPerController
        Case MatrixTypes.LanraLorXLi
          Return LanraLorXLi.DefaultNumberOfZonesPerController
        Case Else

      End Select

    End Function


    ''' <summary>
    ''' Types not listed get the RangeSettings exactly as constructed. Example: the Russound range
    ''' of 0 to 100 in steps of 2 gives 51 settable levels.
    ''' </summary>
    Public Function GetVolumeRange(ByVal type As MatrixTypes) As RangeSettings

      Dim ret As New RangeSettings
      Select Case type
        Case MatrixTypes.LanraLorXLe, MatrixTypes.LanraLorXLi, MatrixTypes.LanraLorDemo
          ret.MinValue = 0
          ret.MaxValue = 80
          ret.StepValue = 1
        Case MatrixTypes.CAM66, MatrixTypes.CAV66, MatrixTypes.CAA66, MatrixTypes.CAS44, MatrixTypes.E5Controller, MatrixTypes.C5Controller
          ret.MinValue = 0
          ret.MaxValue = 100
          ret.StepValue = 2
        Case MatrixTypes.NUVO, MatrixTypes.NUVOEssentia_E6G, MatrixTypes.SimplESE, MatrixTypes.Grand
          ret.MinValue = 0
          ret.MaxValue = 79
          ret.StepValue = 1
        Case MatrixTypes.NUVOEssentia
          ret.MinValue = 0
          ret.MaxValue = 78
          ret.StepValue = 1
        Case MatrixTypes.MSMP
          ret.MinValue = 0
          ret.MaxValue = 100
          ret.StepValue = 1
        Case MatrixTypes.Aria
          ret.MinValue = 0
          ret.MaxValue = 40
          ret.StepValue = 1
      End Select

      Return ret
    End Function
    ''' <summary>
    ''' Tone ranges are centred on 0. The E6G family allows -18 to 18 in steps of 2, which gives 19
    ''' levels.
    ''' </summary>
    Public Function GetEQSettingsRange(ByVal type As MatrixTypes) As RangeSettings
      Dim ret As New RangeSettings
      Select Case type
        Case MatrixTypes.LanraLorXLe, MatrixTypes.LanraLorXLi, MatrixTypes.LanraLorDemo
          ret.MinValue = -7
          ret.MaxValue = 7
          ret.StepValue = 1
        Case MatrixTypes.CAM66, MatrixTypes.CAV66, MatrixTypes.CAA66, MatrixTypes.CAS44, MatrixTypes.E5Controller, MatrixTypes.C5Controller
          ret.MinValue = -10
          ret.MaxValue = 10
          ret.StepValue = 1
        Case MatrixTypes.NUVO, MatrixTypes.NUVOEssentia
          ret.MinValue = -8
          ret.MaxValue = 8
          ret.StepValue = 1
        Case MatrixTypes.NUVOEssentia_E6G, MatrixTypes.Grand, MatrixTypes.SimplESE
          ret.MinValue = -18
          ret.MaxValue = 18
          ret.StepValue = 2
        Case MatrixTypes.MSMP
          ' A 0 to 0 range leaves a single value, so this type offers no tone adjustment.
          ret.MinValue = 0
          ret.MaxValue = 0
          ret.StepValue = 1
        Case MatrixTypes.Aria
          ret.MinValue = -10
          ret.MaxValue = 10
          ret.StepValue = 1
      End Select

      Return ret
    End Function
    ''' <summary>
    ''' Types not listed get the RangeSettings exactly as constructed.
    ''' </summary>
    Public Function GetSourceGainRange(ByVal type As MatrixTypes) As RangeSettings
      Dim ret As New RangeSettings
      Select Case type
        Case MatrixTypes.LanraLorXLe, MatrixTypes.LanraLorXLi, MatrixTypes.LanraLorDemo
          ret.MinValue = -20
          ret.MaxValue = 20
          ret.StepValue = 1
        Case MatrixTypes.CAM66, MatrixTypes.CAV66, MatrixTypes.CAA66, MatrixTypes.CAS44, MatrixTypes.E5Controller, MatrixTypes.C5Controller
          ' Min and max are both 0 here and in the 0 to 0 cases below, so these types have no
          ' adjustable source gain.
          ret.MinValue = 0
          ret.MaxValue = 0
          ret.StepValue = 1
        Case MatrixTypes.NUVOEssentia_E6G, MatrixTypes.NUVOEssentia
          ret.MinValue = 0
          ret.MaxValue = 0
          ret.StepValue = 1
        Case MatrixTypes.NUVO, MatrixTypes.SimplESE, MatrixTypes.Grand
          ' NUVO, SimplESE and Grand are the only types with a positive-only gain range, 0 to 14,
          ' which gives 15 levels.
          ret.MinValue = 0
          ret.MaxValue = 14
          ret.StepValue = 1
        Case MatrixTypes.MSMP
          ret.MinValue = 0
          ret.MaxValue = 0
          ret.StepValue = 1
        Case MatrixTypes.Aria
          ret.MinValue = 0
          ret.MaxValue = 0
          ret.StepValue = 1
      End Select
      Return ret
    End Function

  End Module

End Namespace
