' XM variant of the Russound satellite tuner, whose constructor sets XM as the configured and
' current band and relies on the base class for display events.
Imports Devices.BaseObjects

Namespace AVMatrixSwitch
Public Class AVSource_Russound_XMTuner
    Inherits AVSource_Russound_XMorSIRIUSTuner

    Public Sub New(Parent As BaseObject)
        MyBase.New(Parent, "Russound XMTuner", "Russound XMTuner" & Instancecount)
        TunerTypesConfigured = Remote.MediaItemTypeEnum.XM
        TunerControls = Remote.TunerCapabilitiesEnum.XMOptional
        StationBand.Value = Remote.MediaItemTypeEnum.XM
    End Sub

End Class
End Namespace
