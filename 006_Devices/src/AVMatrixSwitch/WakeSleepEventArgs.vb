' Event argument types that carry a zone number; handlers can cancel the sleep variant.
Namespace AVMatrixSwitch

  Public Class WakeupEventArgs

    Inherits EventArgs
    Public ZoneID As Integer
    Public Schedule As SchedulerItem2

  End Class

  Public Class SleepEventArgs
    Inherits System.ComponentModel.CancelEventArgs
    Public ZoneID As Integer
  End Class

End Namespace
