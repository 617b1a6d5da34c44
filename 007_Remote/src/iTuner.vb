''' <summary>
''' Tuner control per source: information and station queries, single steps, direct tuning by a
''' station string, scan with direction and start flags, seek, and preset recall by bank and preset
''' ID.
''' </summary>
Public Interface iTuner
  Function TunerGetInfo(ByVal sourceID As Int32) As TunerInfo
  Function TunerGetStationInfo(ByVal sourceID As Int32) As MediaItem

  Sub TunerTuneStep(ByVal sourceID As Int32, ByVal up As Boolean)
  Sub TunerTuneDirect(ByVal sourceID As Int32, ByVal station As String)
  Sub TunerScan(ByVal sourceID As Int32, ByVal up As Boolean, ByVal start As Boolean)
  Sub TunerSeek(ByVal sourceID As Int32, ByVal up As Boolean)
  Sub TunerTunePreset(ByVal sourceID As Int32, ByVal BankID As Int32, ByVal presetID As Int32)

End Interface
