' Builds device, container, source, schedule and zone-group objects from a type-name string and
' attaches each to a parent that is already in the object tree under BaseGlobals.RootObj. The
' caller passes the type text, the GUID the new object must carry and the GUID of its parent. The
' parent is looked up first, then a Select Case picks the constructor, and finally the new
' object's GUID is overwritten with the given one. The parent must already be findable before a
' child is asked for, or nothing is built.
Namespace Register

    ''' <summary>
    ''' Module members are shared, so CreateObjectByType is called without creating an instance.
    ''' </summary>
    Public Module Register


        ''' <summary>
        ''' Returns Nothing when ParentID matches no object, or when the type is one of the names
        ''' with an empty Case. It throws ArgumentException for any other unknown name, but only
        ''' after the parent was found.
        ''' </summary>
        Public Function CreateObjectByType(ByVal type As String, ByVal ID As Guid, ByVal ParentID As Guid) As BaseObjects.BaseObject

            Dim newObj As BaseObjects.BaseObject = Nothing
            Dim parentObj As BaseObjects.BaseObject = BaseObjects.BaseGlobals.RootObj.FindObjectByGUID(ParentID)

            ' With no parent, nothing is built and no type check happens, so a bad type name under
            ' a missing parent yields Nothing rather than an exception.
            If parentObj IsNot Nothing Then

                ' Visual Basic Case branches do not fall through, so each name leads to exactly
                ' one constructor call. For example, "LanraLorXLe Matrix" builds only a
                ' LanraLorXLe with parentObj.
                Select Case type
                    Case "Container"
                        newObj = New BaseObjects.Container(parentObj)
                    Case "AVZoneContainer"
                        newObj = New AVMatrixSwitch.AVZoneContainer(parentObj)
                    Case "AVSourceContainer"
                        newObj = New AVMatrixSwitch.AVSourceContainer(parentObj)
                    Case "ZoneGroupContainer"
                        newObj = New AVMatrixSwitch.MultiZoneGroupContainer(parentObj)
                    ' AVScene, like TunerPreset and TunerBank below, is accepted but builds
                    ' nothing. newObj stays Nothing, so the caller gets Nothing back instead of an
                    ' ArgumentException.
                    Case "AVScene"
                    Case "AVZone"
                        newObj = New AVMatrixSwitch.AVZone(parentObj, "AVZone")
                    Case "LanraLorDemo"
                        newObj = New AVMatrixSwitch.LanraLorDemo(parentObj)
                    Case "LanraLorXLe Matrix"
                        newObj = New AVMatrixSwitch.LanraLorXLe(parentObj)
                    Case "LanraLorXLi Matrix"
                        newObj = New AVMatrixSwitch.LanraLorXLi(parentObj)
                    Case "LanraLorXL Zone"
                        ' Zone and keypad types take the parent as BaseDevice. CType throws
                        ' InvalidCastException if the found parent is not a BaseDevice, so these
                        ' names only work under device parents.
                        newObj = New AVMatrixSwitch.LanraLorXL_Zone(CType(parentObj, BaseObjects.BaseDevice))
                    Case "ChannelVision Aria"
                        newObj = New AVMatrixSwitch.ChannelVision_Aria(parentObj)
                    Case "ChannelVision Zone"
                        newObj = New AVMatrixSwitch.ChannelVision_Zone(CType(parentObj, BaseObjects.BaseDevice))
                    Case "CAV66 Zone"
                        newObj = New AVMatrixSwitch.Russound_CAV_6_6_Zone(CType(parentObj, BaseObjects.BaseDevice))
                    Case "NUVO Zone"
                        newObj = New AVMatrixSwitch.NUVOZone(CType(parentObj, BaseObjects.BaseDevice))
                    Case "NUVO Grand Zone"
                        newObj = New AVMatrixSwitch.NUVO_Grand_Concerto_Zone(CType(parentObj, BaseObjects.BaseDevice))
                    Case "Source"
                        newObj = New AVMatrixSwitch.AVSource(parentObj)
                    Case "CAM66 Matrix"
                        newObj = New AVMatrixSwitch.Russound_CAM_6_6(parentObj)
                    Case "CAV66 Matrix"
                        newObj = New AVMatrixSwitch.Russound_CAV_6_6(parentObj)
                    Case "ACA-E5 Matrix"
                        newObj = New AVMatrixSwitch.Russound_ACA_E5(parentObj)
                    Case "ACA-C5 Matrix"
                        newObj = New AVMatrixSwitch.Russound_ACA_C5(parentObj)
                    Case "CAS44 Matrix"
                        newObj = New AVMatrixSwitch.Russound_CAS44(parentObj)
                    Case "CAA66 Matrix"
                        newObj = New AVMatrixSwitch.Russound_CAA66(parentObj)
                    Case "NUVO Matrix"
                        newObj = New AVMatrixSwitch.NUVOMatrixSwitch(parentObj)
                    Case "NUVO Essentia-E6G Matrix"
                        newObj = New AVMatrixSwitch.NUVO_Essentia_E6G(parentObj)
                    Case "NUVO Essentia Matrix"
                        newObj = New AVMatrixSwitch.NUVO_Essentia(parentObj)
                    Case "NUVO Simplese Matrix"
                        newObj = New AVMatrixSwitch.NUVO_Simplese(parentObj)
                    Case "NUVO Grand Matrix"
                        newObj = New AVMatrixSwitch.NUVO_Grand_Concerto(parentObj)
                    Case "MultiSource Media Player"
                        newObj = New AVMatrixSwitch.MultiSourceMediaPlayer(parentObj)
                    Case "Russound AMFMTuner"
                        newObj = New AVMatrixSwitch.AVSource_Russound_AMFMTuner(parentObj)
                    Case "Russound XMTuner"
                        newObj = New AVMatrixSwitch.AVSource_Russound_XMTuner(parentObj)
                    Case "Russound SIRIUSTuner"
                        newObj = New AVMatrixSwitch.AVSource_Russound_SIRIUSTuner(parentObj)
                    Case "NUVO AMFMTuner"
                        newObj = New AVMatrixSwitch.AVSource_NUVO_AMFMTuner(parentObj)
                    Case "NUVO XMTuner"
                        newObj = New AVMatrixSwitch.AVSource_NUVO_XMTuner(parentObj)
                    Case "NUVO AMFM T2SR"
                        newObj = New AVMatrixSwitch.AVSource_NUVO_SiriusTuner_T2SR(parentObj)
                    Case "NUVO Sirius T2SR"
                        newObj = New AVMatrixSwitch.AVSource_NUVO_SiriusTuner_T2SR(parentObj)
                    Case "NUVO DAB T2DAB"
                        newObj = New AVMatrixSwitch.AVSource_NUVO_T2DAB(parentObj)
                    Case "ONKYO T-4555 Tuner"
                        newObj = New AVMatrixSwitch.AVSource_ONKYO_T4555(parentObj)
                    Case "Arcam T32"
                        newObj = New AVMatrixSwitch.AVSource_Arcam_T32(parentObj)
                    Case "Cambridge Audio 650T"
                        newObj = New AVMatrixSwitch.AVSource_CAMBRIDGE_AUDIO_650T(parentObj)
                    ' An empty Case ends the Select at once; it does not run the Schedule branch
                    ' that follows.
                    Case "TunerPreset"
                    Case "TunerBank"
                    Case "Schedule"
                        newObj = New AVMatrixSwitch.SchedulerItemContainer(parentObj)
                    Case "ScheduleItem"
                        newObj = New AVMatrixSwitch.SchedulerItem(parentObj)
                    ' Besides building the container, this branch stores it on the parent through
                    ' a late-bound member. The member is resolved at run time and throws if the
                    ' parent has no WakeupScheduleContainer2.
                    Case "Schedule2"
                        newObj = New AVMatrixSwitch.SchedulerItemContainer2(parentObj)
                        ' the loaded container is its zone's or zone group's, so Init adds no other
                        CObj(parentObj).WakeupScheduleContainer2 = newObj
                    Case "ScheduleItem2"
                        newObj = New AVMatrixSwitch.SchedulerItem2(parentObj)
                    Case "WMP"
                        newObj = New AVMatrixSwitch.AVSource_WMP(parentObj)
                    Case "Browser"
                        newObj = New AVMatrixSwitch.AVSource_Browser(parentObj)
                    Case "Exstreamer"
                        newObj = New AVMatrixSwitch.AVSource_Exstreamer(parentObj)
                    Case "ZoneGroup"
                        newObj = New AVMatrixSwitch.MultiZoneGroup(parentObj)
                    Case "ZoneGroupItem"
                        newObj = New AVMatrixSwitch.MultiZoneGroupItem(parentObj)
                    Case "LanraLorKeypadHub"
                        ' The keypad types are named without the AVMatrixSwitch prefix, so they
                        ' resolve through this namespace or the project's imports.
                        newObj = New LanraLorKeypadHub(CType(parentObj, BaseObjects.BaseDevice))
                    Case "LanraLorKeypad"
                        newObj = New LanraLorKeypad(CType(parentObj, BaseObjects.BaseDevice))
                    ' Any name not listed above lands here, including a spelling variant of a
                    ' listed one, and the message echoes the text received.
                    Case Else
                        Throw New ArgumentException("Invalid Create Object Type: " & type)
                End Select

                ' This check skips the empty Case names, since there is no object to label.
                If newObj IsNot Nothing Then
                    ' Assigning GUID after construction replaces any value the constructor set, so
                    ' the object carries exactly the ID the caller supplied.
                    newObj.GUID = ID
                End If
            End If

            ' newObj is still Nothing here when the parent was missing or an empty Case was taken,
            ' so callers must check for Nothing before using the result.
            Return newObj
        End Function

    End Module

End Namespace
