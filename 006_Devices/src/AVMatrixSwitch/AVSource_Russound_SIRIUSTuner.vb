' Sirius variant of the Russound satellite tuner, which only sets Sirius as its band and
' capabilities and inherits display handling from AVSource_Russound_XMorSIRIUSTuner.
Imports Devices.BaseObjects

Namespace AVMatrixSwitch
Public Class AVSource_Russound_SIRIUSTuner
    Inherits AVSource_Russound_XMorSIRIUSTuner

    Public Sub New(Parent As BaseObject)
        MyBase.New(Parent, "Russound SIRIUSTuner", "Russound SIRIUSTuner" & Instancecount)
        TunerTypesConfigured = Remote.MediaItemTypeEnum.Sirius
        TunerControls = Remote.TunerCapabilitiesEnum.XMOptional
        StationBand.Value = Remote.MediaItemTypeEnum.Sirius
    End Sub


End Class
End Namespace
