' Sets up the shared NUVO tuner base for an AM and FM model, giving its capabilities as a raw
' numeric enum value.
Imports Remote
Imports Devices.BaseObjects

Namespace AVMatrixSwitch
Public Class AVSource_NUVO_AMFMTuner
	Inherits AVSource_NUVO_Tuner

	Public Sub New(ByVal Parent As BaseObject)
		MyBase.New(Parent, "NUVO AMFMTuner", "Nuvo AM/FM Tuner" & AVSource.InstanceCount)
		TunerTypesConfigured = MediaItemTypeEnum.AM Or MediaItemTypeEnum.FM
		TunerControls = CType(943, TunerCapabilitiesEnum)
	End Sub

End Class
End Namespace
