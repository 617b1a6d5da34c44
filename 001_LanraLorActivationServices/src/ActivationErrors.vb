''' <summary>
''' Listing of all possible errors in activation service
''' </summary>
Public Enum ActivationErrors As Integer
    ''' <summary>
    ''' Zero is also the default of any unassigned ActivationErrors variable, so unset results read
    ''' as success.
    ''' </summary>
    ActivationOK = 0
    ActivationServerUnavailable = 1
    ActivationCountExceeded = 2
    InvalidSerialNumber = 3
    ActivationKeyInvalid = 4
    InvalidSystemID = 5
    InvalidDeactivationSystemID = 6
    SerialNumberNotAvailable = 7
    SerialNumberNotFound = 8
    SerialNumberNotActivated = 9
    SerialNumberCannotBeActivated = 10
    Unknown = 11
End Enum
