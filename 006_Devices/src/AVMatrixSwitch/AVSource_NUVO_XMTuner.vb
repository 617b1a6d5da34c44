' Sets up the shared NUVO tuner base for an XM model, giving its media types and capabilities as
' raw numeric enum values.
Imports Remote
Imports Devices.BaseObjects

Namespace AVMatrixSwitch
Public Class AVSource_NUVO_XMTuner
	Inherits AVSource_NUVO_Tuner

	Public Sub New(ByVal Parent As BaseObject)
		MyBase.New(Parent, "NUVO XMTuner", "Nuvo XM Tuner" & AVSource.InstanceCount)
		TunerTypesConfigured = CType(8, MediaItemTypeEnum)
		TunerControls = CType(1440, TunerCapabilitiesEnum)

	End Sub

End Class
End Namespace
