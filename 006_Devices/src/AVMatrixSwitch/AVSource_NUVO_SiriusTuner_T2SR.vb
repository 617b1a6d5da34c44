' Sets up the shared NUVO tuner base for a Sirius model: Sirius and Other media types, step,
' preset and info capabilities, Sirius enabled, the isT2SR flag set and 57600 baud.
Imports Devices.BaseObjects

Namespace AVMatrixSwitch
Public Class AVSource_NUVO_SiriusTuner_T2SR
	Inherits AVSource_NUVO_Tuner

	Public Sub New(ByVal Parent As BaseObject)
		MyBase.New(Parent, "NUVO Sirius T2SR", "Nuvo Sirius Tuner" & AVSource.InstanceCount)
		TunerTypesConfigured = Remote.MediaItemTypeEnum.Sirius Or Remote.MediaItemTypeEnum.Other
		TunerControls = Remote.TunerCapabilitiesEnum.DirectTuneAMFM Or Remote.TunerCapabilitiesEnum.[Step] Or _
			Remote.TunerCapabilitiesEnum.QueryPresets Or _
			 Remote.TunerCapabilitiesEnum.CanGetStationName Or Remote.TunerCapabilitiesEnum.CanGetDescription Or _
			Remote.TunerCapabilitiesEnum.CanGetModeInfo
		EnableSirius(ChangedByEnum.Device) = True
		isT2SR = True
		BaudRate.Value = 57600
	End Sub

End Class
End Namespace
