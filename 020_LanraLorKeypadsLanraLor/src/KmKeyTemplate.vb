' Defines how a button was pressed and the status codes an acknowledgement carries.
Imports System
Imports System.Drawing.Imaging


Public Enum ButtonPressTypeEnum
    Press
    PressAndHold
End Enum

Public Enum AcknowledgeStatusEnum
    Success = 0
    PECError = 1
    InvalidMessageID = 2
    BadLength
    BadPacket
End Enum
