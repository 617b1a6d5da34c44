' Answers questions about the audio matrix switch set up in the object tree. GetMatrix finds the
' active device object under BaseGlobals.RootObj, and the other functions map a MatrixTypes value
' to that model's default controller, source and zone counts and to its volume, EQ and source gain
' ranges. The count functions read shared defaults from each model class, so several enum values
' can resolve through one class. The range functions build a fresh RangeSettings on each call from
' constants kept here. GetMatrix is the only function that touches shared state, and it locks
' RootObj while it searches.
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

      ' foundAny gates the cascade below. Once any name matches, every later name is skipped, so
      ' the order of the blocks is a priority order from first to last.
      Dim foundAny As Boolean = False
      ' o is declared outside the loops and reused as each For Each control variable. After a loop
      ' ends, o still holds the last object it enumerated, and a search that finds nothing leaves
      ' o as the earlier match.
      Dim o As BaseObject = Nothing
      Try
        ' Each search takes and releases the lock on RootObj on its own, so the tree can change
        ' between two searches.
        SyncLock BaseGlobals.RootObj
          For Each o In New GetObjectsByType(BaseGlobals.RootObj, "ACA-E5 Matrix")
            foundAny = True
          Next
        End SyncLock
        ' The ACA-C5 search runs whatever the ACA-E5 search found. If objects of both names exist,
        ' o ends on the last ACA-C5 object, and foundAny is True from either search.
        SyncLock BaseGlobals.RootObj
          For Each o In New GetObjectsByType(BaseGlobals.RootObj, "ACA-C5 Matrix")
            foundAny = True
          Next
        End SyncLock
        ' From here on, each name is searched only while no earlier name has matched.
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

        ' The cast throws when the found object does not derive from AVMatrixSwitchBase. The empty
        ' Catch then turns that, like any other error raised during the searches, into a Nothing
        ' result.
        If foundAny Then
          Return CType(o, AVMatrixSwitchBase)
        End If
      Catch ex As Exception

      End Try
      ' Reached when no name matched or when an exception was swallowed above.
      Return Nothing
    End Function

#End Region

    ''' <summary>
    ''' Visual Basic cases don't fall through, so Xantech, UnknownModel and unlisted types land in
    ''' empty branches and the function returns 0. The two count functions below behave the same
    ''' way.
    ''' </summary>
    Public Function MaxNumberOfControllers(ByVal type As MatrixTypes) As Integer
      ' Both Russound ACA enum values read the default from Russound_ACA_Base here and in
      ' NumberOfZonesPerController. NumberOfSources reads separate E5 and C5 classes instead.
      Select Case type
        Case MatrixTypes.ChannelVision_ARIA
          Return ChannelVision_Aria.DefaultNumberOfControllers
        ' NUVO_Concerto and NUVO_Simplese share the NUVOMatrixSwitch default, and E6G is paired
        ' with Grand Concerto in the same way. The same pairings are used in all three count
        ' functions.
        Case MatrixTypes.NUVO_Concerto, MatrixTypes.NUVO_Simplese
          Return NUVOMatrixSwitch.DefaultNumberOfControllers
        Case MatrixTypes.NUVO_Essentia_E6G, MatrixTypes.NUVO_Grand_Concerto
          Return NUVO_Essentia_E6G.DefaultNumberOfControllers
        Case MatrixTypes.NUVO_Essentia
          Return NUVO_Essentia.DefaultNumberOfControllers
        Case MatrixTypes.Russound_CAA66
          Return Russound_CAA66.DefaultNumberOfControllers
        Case MatrixTypes.Russound_CAS44
          Return Russound_CAS44.DefaultNumberOfControllers
        Case MatrixTypes.Russound_CAM_6_6
          Return Russound_CAM_6_6.DefaultNumberOfControllers
        Case MatrixTypes.Russound_CAV_6_6
          Return Russound_CAV_6_6.DefaultNumberOfControllers
        Case MatrixTypes.Russound_ACA_E5
          Return Russound_ACA_Base.DefaultNumberOfControllers
        Case MatrixTypes.Russound_MCA_C5
          Return Russound_ACA_Base.DefaultNumberOfControllers
        Case MatrixTypes.Xantech_ZPR6810, MatrixTypes.Xantech_MC44, MatrixTypes.Xantech_MC88
        Case MatrixTypes.UnknownModel
        Case MatrixTypes.MultiSource_MediaPlayer
          Return MultiSourceMediaPlayer.DefaultNumberOfControllers
        Case MatrixTypes.LanraLorDemo_Matrix
          Return LanraLorDemo.DefaultNumberOfControllers
        Case MatrixTypes.LanraLorXLe_Matrix
          Return LanraLorXLe.DefaultNumberOfControllers
        Case MatrixTypes.LanraLorXLi_Matrix
          Return LanraLorXLi.DefaultNumberOfControllers
        Case Else

      End Select

    End Function

    ''' <summary>
    ''' Returns 0 for Xantech, UnknownModel and unlisted types.
    ''' </summary>
    Public Function NumberOfSources(ByVal type As MatrixTypes) As Integer
      ' In this function the ACA E5 and C5 values read their own model classes, so their source
      ' counts can differ even though their controller and zone counts come from one shared base
      ' class.
      Select Case type
        Case MatrixTypes.ChannelVision_ARIA
          Return ChannelVision_Aria.DefaultNumberOfSources
        Case MatrixTypes.NUVO_Concerto, MatrixTypes.NUVO_Simplese
          Return NUVOMatrixSwitch.DefaultNumberOfSources
        Case MatrixTypes.NUVO_Essentia_E6G, MatrixTypes.NUVO_Grand_Concerto
          Return NUVO_Essentia_E6G.DefaultNumberOfSources
        Case MatrixTypes.NUVO_Essentia
          Return NUVO_Essentia.DefaultNumberOfSources
        Case MatrixTypes.Russound_CAA66
          Return Russound_CAA66.DefaultNumberOfSources
        Case MatrixTypes.Russound_CAS44
          Return Russound_CAS44.DefaultNumberOfSources
        Case MatrixTypes.Russound_CAM_6_6
          Return Russound_CAM_6_6.DefaultNumberOfSources
        Case MatrixTypes.Russound_CAV_6_6
          Return Russound_CAV_6_6.DefaultNumberOfSources
        Case MatrixTypes.Russound_ACA_E5
          Return Russound_ACA_E5.DefaultNumberOfSources
        Case MatrixTypes.Russound_MCA_C5
          Return Russound_ACA_C5.DefaultNumberOfSources
        Case MatrixTypes.Xantech_ZPR6810, MatrixTypes.Xantech_MC44, MatrixTypes.Xantech_MC88
        Case MatrixTypes.UnknownModel
        Case MatrixTypes.MultiSource_MediaPlayer
          Return MultiSourceMediaPlayer.DefaultNumberOfSources
        Case MatrixTypes.LanraLorDemo_Matrix
          Return LanraLorDemo.DefaultNumberOfSources
        Case MatrixTypes.LanraLorXLe_Matrix
          Return LanraLorXLe.DefaultNumberOfSources
        Case MatrixTypes.LanraLorXLi_Matrix
          Return LanraLorXLi.DefaultNumberOfSources
        Case Else

      End Select

    End Function

    ''' <summary>
    ''' Uses the same mapping as MaxNumberOfControllers. The empty Xantech and UnknownModel branches
    ''' and Case Else fall out of the Select, so the function ends without a Return and yields the
    ''' Integer default 0.
    ''' </summary>
    Public Function NumberOfZonesPerController(ByVal type As MatrixTypes) As Integer
      Select Case type
        Case MatrixTypes.ChannelVision_ARIA
          Return ChannelVision_Aria.DefaultNumberOfZonesPerController
        Case MatrixTypes.NUVO_Concerto, MatrixTypes.NUVO_Simplese
          Return NUVOMatrixSwitch.DefaultNumberOfZonesPerController
        Case MatrixTypes.NUVO_Essentia_E6G, MatrixTypes.NUVO_Grand_Concerto
          Return NUVO_Essentia_E6G.DefaultNumberOfZonesPerController
        Case MatrixTypes.NUVO_Essentia
          Return NUVO_Essentia.DefaultNumberOfZonesPerController
        Case MatrixTypes.Russound_CAA66
          Return Russound_CAA66.DefaultNumberOfZonesPerController
        Case MatrixTypes.Russound_CAS44
          Return Russound_CAS44.DefaultNumberOfZonesPerController
        Case MatrixTypes.Russound_CAM_6_6
          Return Russound_CAM_6_6.DefaultNumberOfZonesPerController
        Case MatrixTypes.Russound_CAV_6_6
          Return Russound_CAV_6_6.DefaultNumberOfZonesPerController
        Case MatrixTypes.Russound_ACA_E5
          Return Russound_ACA_Base.DefaultNumberOfZonesPerController
        Case MatrixTypes.Russound_MCA_C5
          Return Russound_ACA_Base.DefaultNumberOfZonesPerController
        Case MatrixTypes.Xantech_ZPR6810, MatrixTypes.Xantech_MC44, MatrixTypes.Xantech_MC88
        Case MatrixTypes.UnknownModel
        Case MatrixTypes.MultiSource_MediaPlayer
          Return MultiSourceMediaPlayer.DefaultNumberOfZonesPerController
        Case MatrixTypes.LanraLorDemo_Matrix
          Return LanraLorDemo.DefaultNumberOfZonesPerController
        Case MatrixTypes.LanraLorXLe_Matrix
          Return LanraLorXLe.DefaultNumberOfZonesPerController
        Case MatrixTypes.LanraLorXLi_Matrix
          Return LanraLorXLi.DefaultNumberOfZonesPerController
        Case Else

      End Select

    End Function


    ''' <summary>
    ''' A new RangeSettings is built on each call, so a caller can change the result without
    ''' affecting anyone else. Types with no branch here, such as the Xantech models and
    ''' UnknownModel, get the object back with no field assigned.
    ''' </summary>
    Public Function GetVolumeRange(ByVal type As MatrixTypes) As RangeSettings

      Dim ret As New RangeSettings
      Select Case type
        Case MatrixTypes.LanraLorXLe_Matrix, MatrixTypes.LanraLorXLi_Matrix, MatrixTypes.LanraLorDemo_Matrix
          ret.MinValue = 0
          ret.MaxValue = 80
          ret.StepValue = 1
        ' The Russound group moves in steps of 2 from 0 to 100, which gives 51 levels: 0, 2, 4 and
        ' so on up to 100.
        Case MatrixTypes.Russound_CAM_6_6, MatrixTypes.Russound_CAV_6_6, MatrixTypes.Russound_CAA66, MatrixTypes.Russound_CAS44, MatrixTypes.Russound_ACA_E5, MatrixTypes.Russound_MCA_C5
          ret.MinValue = 0
          ret.MaxValue = 100
          ret.StepValue = 2
        ' Simplese is grouped with E6G and Grand Concerto here, with a range of 0 to 79, while
        ' Concerto and Essentia stop at 78. The count functions group Simplese with Concerto
        ' instead, so the groupings differ between functions.
        Case MatrixTypes.NUVO_Essentia_E6G, MatrixTypes.NUVO_Simplese, MatrixTypes.NUVO_Grand_Concerto
          ret.MinValue = 0
          ret.MaxValue = 79
          ret.StepValue = 1
        Case MatrixTypes.NUVO_Concerto, MatrixTypes.NUVO_Essentia
          ret.MinValue = 0
          ret.MaxValue = 78
          ret.StepValue = 1
        Case MatrixTypes.MultiSource_MediaPlayer
          ret.MinValue = 0
          ret.MaxValue = 100
          ret.StepValue = 1
        Case MatrixTypes.ChannelVision_ARIA
          ret.MinValue = 0
          ret.MaxValue = 40
          ret.StepValue = 1
      End Select

      Return ret
    End Function
    ''' <summary>
    ''' Built the same way as GetVolumeRange, and unlisted types again get a RangeSettings with no
    ''' field assigned.
    ''' </summary>
    Public Function GetEQSettingsRange(ByVal type As MatrixTypes) As RangeSettings
      Dim ret As New RangeSettings
      Select Case type
        Case MatrixTypes.LanraLorXLe_Matrix, MatrixTypes.LanraLorXLi_Matrix, MatrixTypes.LanraLorDemo_Matrix
          ret.MinValue = -7
          ret.MaxValue = 7
          ret.StepValue = 1
        Case MatrixTypes.Russound_CAM_6_6, MatrixTypes.Russound_CAV_6_6, MatrixTypes.Russound_CAA66, MatrixTypes.Russound_CAS44, MatrixTypes.Russound_ACA_E5, MatrixTypes.Russound_MCA_C5
          ret.MinValue = -10
          ret.MaxValue = 10
          ret.StepValue = 1
        Case MatrixTypes.NUVO_Concerto, MatrixTypes.NUVO_Essentia
          ret.MinValue = -8
          ret.MaxValue = 8
          ret.StepValue = 1
        ' E6G, Grand Concerto and Simplese span -18 to 18 in steps of 2, which is 19 settings
        ' counting 0.
        Case MatrixTypes.NUVO_Essentia_E6G, MatrixTypes.NUVO_Grand_Concerto, MatrixTypes.NUVO_Simplese
          ret.MinValue = -18
          ret.MaxValue = 18
          ret.StepValue = 2
        ' With the minimum equal to the maximum, the only value inside the range is 0.
        Case MatrixTypes.MultiSource_MediaPlayer
          ret.MinValue = 0
          ret.MaxValue = 0
          ret.StepValue = 1
        Case MatrixTypes.ChannelVision_ARIA
          ret.MinValue = -10
          ret.MaxValue = 10
          ret.StepValue = 1
      End Select

      Return ret
    End Function
    ''' <summary>
    ''' Source gain groups the NUVO models differently again. Essentia and E6G get the single-value
    ''' range 0 to 0, while Concerto, Simplese and Grand Concerto get 0 to 14, which is 15 settings.
    ''' </summary>
    Public Function GetSourceGainRange(ByVal type As MatrixTypes) As RangeSettings
      Dim ret As New RangeSettings
      Select Case type
        Case MatrixTypes.LanraLorXLe_Matrix, MatrixTypes.LanraLorXLi_Matrix, MatrixTypes.LanraLorDemo_Matrix
          ret.MinValue = -20
          ret.MaxValue = 20
          ret.StepValue = 1
        ' Every Russound model, as well as MultiSource and ChannelVision below, is limited to the
        ' single value 0.
        Case MatrixTypes.Russound_CAM_6_6, MatrixTypes.Russound_CAV_6_6, MatrixTypes.Russound_CAA66, MatrixTypes.Russound_CAS44, MatrixTypes.Russound_ACA_E5, MatrixTypes.Russound_MCA_C5
          ret.MinValue = 0
          ret.MaxValue = 0
          ret.StepValue = 1
        Case MatrixTypes.NUVO_Essentia_E6G, MatrixTypes.NUVO_Essentia
          ret.MinValue = 0
          ret.MaxValue = 0
          ret.StepValue = 1
        Case MatrixTypes.NUVO_Concerto, MatrixTypes.NUVO_Simplese, MatrixTypes.NUVO_Grand_Concerto
          ret.MinValue = 0
          ret.MaxValue = 14
          ret.StepValue = 1
        Case MatrixTypes.MultiSource_MediaPlayer
          ret.MinValue = 0
          ret.MaxValue = 0
          ret.StepValue = 1
        Case MatrixTypes.ChannelVision_ARIA
          ret.MinValue = 0
          ret.MaxValue = 0
          ret.StepValue = 1
      End Select
      Return ret
    End Function

  End Module

End Namespace
