' Names where a change came from, the kind of input control, the property data type and the
' property access mode used by the base device objects.
Namespace BaseObjects
#Region "Enums"
    ''' <summary>
    ''' Implicit numbering from 0 (XML = 0, SerialPort = 5) means a new member must go at the end so
    ''' stored numbers keep their meaning.
    ''' </summary>
    Public Enum ChangedByEnum
        XML
        Device
        Program
        Ignore
        Other
        SerialPort
    End Enum

    Public Enum ControlTypeEnum
        TextBox
        CheckBox
        ComboBox
        TrackBar
        UpDown
        Button
        LinkLabel
    End Enum

    Public Enum PropertyTypesEnum
        TypeInteger
        TypeDate
        TypeBoolean
        TypeString
        TypeGUID
        TypeCommand
        TypeKeyValueList
    End Enum

    Public Enum ReadWritePropertyEnum
        ReadOnlyProperty
        WriteOnlyProperty
        ReadWriteProperty
    End Enum
#End Region
End Namespace
