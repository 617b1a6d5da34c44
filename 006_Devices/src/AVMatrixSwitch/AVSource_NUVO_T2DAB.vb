' Sets up the shared NUVO tuner base for a DAB model. It matches the Sirius T2SR setup but adds
' the Bands capability, enables DAB, and still sets isT2SR at 57600 baud.
Imports Devices.BaseObjects

Namespace AVMatrixSwitch
Public Class AVSource_NUVO_T2DAB
	Inherits AVSource_NUVO_Tuner

	Public Sub New(ByVal Parent As BaseObject)
		MyBase.New(Parent, "NUVO DAB T2DAB", "Nuvo DAB Tuner" & AVSource.InstanceCount)
		TunerTypesConfigured = Remote.MediaItemTypeEnum.DAB Or Remote.MediaItemTypeEnum.Other
		TunerControls = Remote.TunerCapabilitiesEnum.DirectTuneAMFM Or Remote.TunerCapabilitiesEnum.[Step] Or _
			Remote.TunerCapabilitiesEnum.Bands Or Remote.TunerCapabilitiesEnum.QueryPresets Or _
			Remote.TunerCapabilitiesEnum.CanGetStationName Or Remote.TunerCapabilitiesEnum.CanGetDescription Or _
			Remote.TunerCapabilitiesEnum.CanGetModeInfo

		EnableDAB(ChangedByEnum.Device) = True
		isT2SR = True
		BaudRate.Value = 57600
	End Sub
End Class
End Namespace
