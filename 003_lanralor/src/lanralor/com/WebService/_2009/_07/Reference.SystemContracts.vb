' Declares the data contracts that the serializer in System.Runtime.Serialization reads from and
' writes to the service's XML namespace: application status, a reusable integer range, source
' descriptions, system description and per-zone state. Each class is a passive property bag, with
' each public property reading and writing one private backing field and doing no checks, so
' values pass through exactly as received or assigned. SystemInfo nests two SettingsRange
' instances, and ZoneInfo carries arrays of WakeupScheduleItem and ZoneGroupItem, so one
' serialization call walks the whole object graph. Each class implements IExtensibleDataObject,
' which lets elements these classes do not define survive a read-then-write round trip. Option
' Strict Off permits implicit narrowing conversions when code outside assigns to these properties.
Option Strict Off
Option Explicit On

Imports System
Imports System.Diagnostics

Namespace lanralor.com.WebService._2009._07
    
    ''' <summary>
    ''' The contract name and namespace in this attribute, together with the property names, make up
    ''' the wire format. Renaming the class, a property or the namespace string changes the XML the
    ''' serializer expects, so peers built against the old names stop matching. DebuggerStepThrough
    ''' makes the debugger step over these accessors rather than into them.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute(Name:="ApplicationInfo", [Namespace]:="http://LanraLor.com/WebService/2009/07"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "3.0.0.0")>  _
    Public Class ApplicationInfo
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject
        
        ''' <summary>
        ''' This is filled by the serializer with any incoming elements that have no matching
        ''' DataMember, and those elements are written back out when the object is serialized again.
        ''' It stays Nothing when nothing unknown arrived or the object was built in code.
        ''' </summary>
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        Private AppInitializedField As Boolean
        
        ''' <summary>
        ''' A String member is left as Nothing when its element is absent from the message, so
        ''' callers must handle Nothing as well as an empty string.
        ''' </summary>
        Private LanraLorVersionField As String
        
        ''' <summary>
        ''' An Integer or Boolean member whose element is absent keeps its type's default, 0 or
        ''' False, because members here carry no IsRequired setting. An absent value therefore
        ''' cannot be told apart from a sent 0 or False.
        ''' </summary>
        Private LastChangeEventIDField As Integer
        
        Private LicenseValidField As Boolean
        
        Private SessionIDField As String
        
        Private TaskCompletedField As Boolean
        
        Private TaskNameField As String
        
        Private TaskProgressField As Integer
        
        Private WebServicesVersionField As String
        
        ''' <summary>
        ''' No DataMember here gives an Order, so the serializer emits members in ordinal name
        ''' order. Lowercase letters sort after uppercase ones, so iPodDevicesDocked is written
        ''' after WebServicesVersion even though it reads first alphabetically.
        ''' </summary>
        Private iPodDevicesDockedField As Boolean
        
        ''' <summary>
        ''' This property carries no DataMember attribute, so it is not itself written as an
        ''' element. The serializer reaches it through the IExtensibleDataObject interface instead.
        ''' </summary>
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        ''' <summary>
        ''' With no Name argument, the element name is the property name exactly as spelled,
        ''' including case.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property AppInitialized() As Boolean
            Get
                Return Me.AppInitializedField
            End Get
            Set
                Me.AppInitializedField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property LanraLorVersion() As String
            Get
                Return Me.LanraLorVersionField
            End Get
            Set
                Me.LanraLorVersionField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property LastChangeEventID() As Integer
            Get
                Return Me.LastChangeEventIDField
            End Get
            Set
                Me.LastChangeEventIDField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property LicenseValid() As Boolean
            Get
                Return Me.LicenseValidField
            End Get
            Set
                Me.LicenseValidField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property SessionID() As String
            Get
                Return Me.SessionIDField
            End Get
            Set
                Me.SessionIDField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property TaskCompleted() As Boolean
            Get
                Return Me.TaskCompletedField
            End Get
            Set
                Me.TaskCompletedField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property TaskName() As String
            Get
                Return Me.TaskNameField
            End Get
            Set
                Me.TaskNameField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property TaskProgress() As Integer
            Get
                Return Me.TaskProgressField
            End Get
            Set
                Me.TaskProgressField = value
            End Set
        End Property
        
        ''' <summary>
        ''' On reading, the serializer expects members in the same ordinal order it writes them. An
        ''' element that arrives out of that order is not bound to its property and ends up in
        ''' ExtensionData instead.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property WebServicesVersion() As String
            Get
                Return Me.WebServicesVersionField
            End Get
            Set
                Me.WebServicesVersionField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property iPodDevicesDocked() As Boolean
            Get
                Return Me.iPodDevicesDockedField
            End Get
            Set
                Me.iPodDevicesDockedField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Three integers describe a numeric span. The class itself relates them in no way, so nothing
    ''' stops Minimum from exceeding Maximum or Increment from being 0 or negative; a range with
    ''' Minimum 10 and Maximum 0 serializes unchanged.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute(Name:="SettingsRange", [Namespace]:="http://LanraLor.com/WebService/2009/07"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "3.0.0.0")>  _
    Public Class SettingsRange
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject
        
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' Serialized first of the three because "Increment" sorts before "Maximum" and "Minimum".
        ''' </summary>
        Private IncrementField As Integer
        
        Private MaximumField As Integer
        
        Private MinimumField As Integer
        
        ''' <summary>
        ''' Works the same way as the matching member in the other contracts: it keeps unrecognized
        ''' incoming elements so they can be written back out.
        ''' </summary>
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Increment() As Integer
            Get
                Return Me.IncrementField
            End Get
            Set
                Me.IncrementField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Maximum() As Integer
            Get
                Return Me.MaximumField
            End Get
            Set
                Me.MaximumField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Minimum() As Integer
            Get
                Return Me.MinimumField
            End Get
            Set
                Me.MinimumField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' The attribute order on this class differs from the one above it, but attribute order has no
    ''' effect on serialization. Only the contract name, namespace and member names matter.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "3.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="SourceInfo", [Namespace]:="http://LanraLor.com/WebService/2009/07"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Public Class SourceInfo
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject
        
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' The name is shared with ZoneInfo.Hidden, but the two are separate members of separate
        ''' contracts and nothing here keeps them in step.
        ''' </summary>
        Private HiddenField As Boolean
        
        Private IsSharedField As Boolean
        
        ''' <summary>
        ''' This is a plain Integer passed through as received. The class attaches no meaning to
        ''' individual values or bits, so any interpretation belongs to the code that reads it.
        ''' </summary>
        Private MediaTypesSupportedField As Integer
        
        Private NameField As String
        
        ''' <summary>
        ''' Nothing in this class enforces uniqueness. Two SourceInfo objects with the same SourceID
        ''' serialize without complaint, so any lookup by this value must decide how to handle
        ''' duplicates.
        ''' </summary>
        Private SourceIDField As Integer
        
        ''' <summary>
        ''' The wire element is named "Type" because the property is named Type. In VB this member
        ''' name does not clash with System.Type where it is accessed through an instance.
        ''' </summary>
        Private TypeField As Integer
        
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Hidden() As Boolean
            Get
                Return Me.HiddenField
            End Get
            Set
                Me.HiddenField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property IsShared() As Boolean
            Get
                Return Me.IsSharedField
            End Get
            Set
                Me.IsSharedField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property MediaTypesSupported() As Integer
            Get
                Return Me.MediaTypesSupportedField
            End Get
            Set
                Me.MediaTypesSupportedField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Name() As String
            Get
                Return Me.NameField
            End Get
            Set
                Me.NameField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property SourceID() As Integer
            Get
                Return Me.SourceIDField
            End Get
            Set
                Me.SourceIDField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Type() As Integer
            Get
                Return Me.TypeField
            End Get
            Set
                Me.TypeField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Holds counts, vendor display strings and two nested ranges. The counts are stored values
    ''' only; nothing here ties NumberOfZones or NumberOfSources to the length of any collection.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute(Name:="SystemInfo", [Namespace]:="http://LanraLor.com/WebService/2009/07"),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "3.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Public Class SystemInfo
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject
        
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' As with the other Integer codes in this file, the value is carried without
        ''' interpretation.
        ''' </summary>
        Private ControllerFeaturesField As Integer
        
        ''' <summary>
        ''' This reference is serialized as a nested SettingsRange element. If it is Nothing, the
        ''' serializer writes a nil element, and a reader then receives Nothing rather than an empty
        ''' range, so callers must check it before reading Minimum or Maximum.
        ''' </summary>
        Private EQSettingsField As SettingsRange
        
        Private NumberOfSourcesField As Integer
        
        Private NumberOfZoneGroupsField As Integer
        
        Private NumberOfZonesField As Integer
        
        ''' <summary>
        ''' The vendor image members are opaque String identifiers; this class neither resolves nor
        ''' checks them.
        ''' </summary>
        Private VendorBrowserBackgroundImageIDField As String
        
        Private VendorBrowserWatermarkImageIDField As String
        
        Private VendorIPhoneBackgroundImageIDField As String
        
        Private VendorIPhoneDefaultRoomImageIDField As String
        
        Private VendorIPhoneStartupImageIDField As String
        
        Private VendorNameField As String
        
        Private VendorProductNameField As String
        
        ''' <summary>
        ''' Stored as a String with no format check, so a malformed value passes through unchanged.
        ''' </summary>
        Private VendorWebSiteURLField As String
        
        ''' <summary>
        ''' This is a second, independent SettingsRange instance. Assigning the same object to both
        ''' EQSettings and VolumeSettings makes the two properties share one instance in memory, so
        ''' changing one changes the other.
        ''' </summary>
        Private VolumeSettingsField As SettingsRange
        
        Private ZonesCustomOrderedField As Boolean
        
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ControllerFeatures() As Integer
            Get
                Return Me.ControllerFeaturesField
            End Get
            Set
                Me.ControllerFeaturesField = value
            End Set
        End Property
        
        ''' <summary>
        ''' The getter returns the stored reference itself, not a copy, so changing the returned
        ''' SettingsRange changes this SystemInfo's contents.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property EQSettings() As SettingsRange
            Get
                Return Me.EQSettingsField
            End Get
            Set
                Me.EQSettingsField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property NumberOfSources() As Integer
            Get
                Return Me.NumberOfSourcesField
            End Get
            Set
                Me.NumberOfSourcesField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property NumberOfZoneGroups() As Integer
            Get
                Return Me.NumberOfZoneGroupsField
            End Get
            Set
                Me.NumberOfZoneGroupsField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property NumberOfZones() As Integer
            Get
                Return Me.NumberOfZonesField
            End Get
            Set
                Me.NumberOfZonesField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property VendorBrowserBackgroundImageID() As String
            Get
                Return Me.VendorBrowserBackgroundImageIDField
            End Get
            Set
                Me.VendorBrowserBackgroundImageIDField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property VendorBrowserWatermarkImageID() As String
            Get
                Return Me.VendorBrowserWatermarkImageIDField
            End Get
            Set
                Me.VendorBrowserWatermarkImageIDField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property VendorIPhoneBackgroundImageID() As String
            Get
                Return Me.VendorIPhoneBackgroundImageIDField
            End Get
            Set
                Me.VendorIPhoneBackgroundImageIDField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property VendorIPhoneDefaultRoomImageID() As String
            Get
                Return Me.VendorIPhoneDefaultRoomImageIDField
            End Get
            Set
                Me.VendorIPhoneDefaultRoomImageIDField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property VendorIPhoneStartupImageID() As String
            Get
                Return Me.VendorIPhoneStartupImageIDField
            End Get
            Set
                Me.VendorIPhoneStartupImageIDField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property VendorName() As String
            Get
                Return Me.VendorNameField
            End Get
            Set
                Me.VendorNameField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property VendorProductName() As String
            Get
                Return Me.VendorProductNameField
            End Get
            Set
                Me.VendorProductNameField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property VendorWebSiteURL() As String
            Get
                Return Me.VendorWebSiteURLField
            End Get
            Set
                Me.VendorWebSiteURLField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property VolumeSettings() As SettingsRange
            Get
                Return Me.VolumeSettingsField
            End Get
            Set
                Me.VolumeSettingsField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Serialized last in this class, since "ZonesCustomOrdered" sorts after every other member
        ''' name here.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ZonesCustomOrdered() As Boolean
            Get
                Return Me.ZonesCustomOrderedField
            End Get
            Set
                Me.ZonesCustomOrderedField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Carries the full state of one zone as flat scalars plus two arrays. None of the related
    ''' values are cross-checked: Volume is not clamped to MaxVolume, and FixedVolume is stored
    ''' whether or not FixedVolumeEnabled is True.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "3.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="ZoneInfo", [Namespace]:="http://LanraLor.com/WebService/2009/07"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Public Class ZoneInfo
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject
        
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        Private BalanceField As Integer
        
        Private BassField As Integer
        
        Private DNDField As Boolean
        
        Private EnableMuteOrPageField As Integer
        
        ''' <summary>
        ''' A plain Integer. The class does not split it into individual sources or relate it to
        ''' SourceInfo.SourceID.
        ''' </summary>
        Private EnabledSourcesField As Integer
        
        Private FixedVolumeField As Integer
        
        Private FixedVolumeEnabledField As Boolean
        
        Private HiddenField As Boolean
        
        Private IsSourceLockedField As Boolean
        
        Private IsSourceSharedField As Boolean
        
        Private KeypadLockField As Boolean
        
        Private LocationField As String
        
        ''' <summary>
        ''' Stored alongside Location but never used by this class to order anything; sorting is
        ''' left to whoever reads the collection of zones.
        ''' </summary>
        Private LocationSortIndexField As Integer
        
        Private LoudnessField As Boolean
        
        Private MasterModeField As Boolean
        
        Private MaxVolumeField As Integer
        
        Private MuteField As Boolean
        
        Private NameField As String
        
        Private PageVolumeField As Integer
        
        Private PartyModeField As Boolean
        
        Private PowerField As Boolean
        
        Private PowerOnVolumeField As Integer
        
        Private ResetPowerOnVolumeField As Boolean
        
        Private SleepEnabledField As Boolean
        
        ''' <summary>
        ''' Unlike WakeupEventSchedule, this is a single Integer rather than an array, so one value
        ''' is all that can be carried here.
        ''' </summary>
        Private SleepEventScheduleField As Integer
        
        Private SourceIDField As Integer
        
        Private TrebleField As Integer
        
        Private VolumeField As Integer
        
        Private VolumeControlTypeField As Integer
        
        ''' <summary>
        ''' An array-typed member. A missing element leaves it as Nothing, while an element with no
        ''' items produces a zero-length array, so callers must handle both cases.
        ''' </summary>
        Private WakeupEventScheduleField() As WakeupScheduleItem
        
        Private WakeupScheduledField As Boolean
        
        ''' <summary>
        ''' The same Nothing-versus-empty distinction applies here. The getter hands out the stored
        ''' array itself, so assigning into its slots changes this ZoneInfo directly.
        ''' </summary>
        Private ZoneGroupInfoField() As ZoneGroupItem
        
        Private ZoneIDField As Integer
        
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Balance() As Integer
            Get
                Return Me.BalanceField
            End Get
            Set
                Me.BalanceField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Bass() As Integer
            Get
                Return Me.BassField
            End Get
            Set
                Me.BassField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property DND() As Boolean
            Get
                Return Me.DNDField
            End Get
            Set
                Me.DNDField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property EnableMuteOrPage() As Integer
            Get
                Return Me.EnableMuteOrPageField
            End Get
            Set
                Me.EnableMuteOrPageField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property EnabledSources() As Integer
            Get
                Return Me.EnabledSourcesField
            End Get
            Set
                Me.EnabledSourcesField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property FixedVolume() As Integer
            Get
                Return Me.FixedVolumeField
            End Get
            Set
                Me.FixedVolumeField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property FixedVolumeEnabled() As Boolean
            Get
                Return Me.FixedVolumeEnabledField
            End Get
            Set
                Me.FixedVolumeEnabledField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Hidden() As Boolean
            Get
                Return Me.HiddenField
            End Get
            Set
                Me.HiddenField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property IsSourceLocked() As Boolean
            Get
                Return Me.IsSourceLockedField
            End Get
            Set
                Me.IsSourceLockedField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property IsSourceShared() As Boolean
            Get
                Return Me.IsSourceSharedField
            End Get
            Set
                Me.IsSourceSharedField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property KeypadLock() As Boolean
            Get
                Return Me.KeypadLockField
            End Get
            Set
                Me.KeypadLockField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Location() As String
            Get
                Return Me.LocationField
            End Get
            Set
                Me.LocationField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property LocationSortIndex() As Integer
            Get
                Return Me.LocationSortIndexField
            End Get
            Set
                Me.LocationSortIndexField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Loudness() As Boolean
            Get
                Return Me.LoudnessField
            End Get
            Set
                Me.LoudnessField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property MasterMode() As Boolean
            Get
                Return Me.MasterModeField
            End Get
            Set
                Me.MasterModeField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property MaxVolume() As Integer
            Get
                Return Me.MaxVolumeField
            End Get
            Set
                Me.MaxVolumeField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Mute() As Boolean
            Get
                Return Me.MuteField
            End Get
            Set
                Me.MuteField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Name() As String
            Get
                Return Me.NameField
            End Get
            Set
                Me.NameField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property PageVolume() As Integer
            Get
                Return Me.PageVolumeField
            End Get
            Set
                Me.PageVolumeField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property PartyMode() As Boolean
            Get
                Return Me.PartyModeField
            End Get
            Set
                Me.PartyModeField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Power() As Boolean
            Get
                Return Me.PowerField
            End Get
            Set
                Me.PowerField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property PowerOnVolume() As Integer
            Get
                Return Me.PowerOnVolumeField
            End Get
            Set
                Me.PowerOnVolumeField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ResetPowerOnVolume() As Boolean
            Get
                Return Me.ResetPowerOnVolumeField
            End Get
            Set
                Me.ResetPowerOnVolumeField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property SleepEnabled() As Boolean
            Get
                Return Me.SleepEnabledField
            End Get
            Set
                Me.SleepEnabledField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property SleepEventSchedule() As Integer
            Get
                Return Me.SleepEventScheduleField
            End Get
            Set
                Me.SleepEventScheduleField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property SourceID() As Integer
            Get
                Return Me.SourceIDField
            End Get
            Set
                Me.SourceIDField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Treble() As Integer
            Get
                Return Me.TrebleField
            End Get
            Set
                Me.TrebleField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Volume() As Integer
            Get
                Return Me.VolumeField
            End Get
            Set
                Me.VolumeField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property VolumeControlType() As Integer
            Get
                Return Me.VolumeControlTypeField
            End Get
            Set
                Me.VolumeControlTypeField = value
            End Set
        End Property
        
        ''' <summary>
        ''' WakeupScheduled is a separate Boolean. Nothing here keeps it consistent with whether
        ''' this array is Nothing, empty or populated.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property WakeupEventSchedule() As WakeupScheduleItem()
            Get
                Return Me.WakeupEventScheduleField
            End Get
            Set
                Me.WakeupEventScheduleField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property WakeupScheduled() As Boolean
            Get
                Return Me.WakeupScheduledField
            End Get
            Set
                Me.WakeupScheduledField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Each ZoneGroupItem in the array is serialized with its own contract and placed inside
        ''' this element.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ZoneGroupInfo() As ZoneGroupItem()
            Get
                Return Me.ZoneGroupInfoField
            End Get
            Set
                Me.ZoneGroupInfoField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Serialized after ZoneGroupInfo because "ZoneG" sorts before "ZoneI". As with SourceID,
        ''' nothing here enforces uniqueness across zones.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ZoneID() As Integer
            Get
                Return Me.ZoneIDField
            End Get
            Set
                Me.ZoneIDField = value
            End Set
        End Property
    End Class
End Namespace
