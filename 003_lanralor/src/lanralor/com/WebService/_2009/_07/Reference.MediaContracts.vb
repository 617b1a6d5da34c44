' Declares the data-transfer classes for a service contract. Each class keeps private backing
' fields behind public read/write properties marked DataMember, so DataContractSerializer can
' write them to XML, and read them back, under the contract name and namespace given in each
' class's DataContract attribute. Option Strict Off allows implicit narrowing conversions and late
' binding in this file. The types nest: NowPlayingMediaItem2 and NowPlayingQueue2 carry MediaItem2
' values, MediaItem2 holds child MediaItem2 arrays and KeyValueElem entries, and
' WakeupScheduleItem holds two TimeSetting values. Every class implements IExtensibleDataObject,
' and no property validates or converts, so ranges, units and the meaning of each integer code are
' left to callers.
Option Strict Off
Option Explicit On
Imports System
Imports System.Diagnostics
Imports System.Runtime.Serialization

Namespace lanralor.com.WebService._2009._07
    
    '''<summary>
    '''Now playing media item context.
    '''</summary>
    <System.Runtime.Serialization.DataContractAttribute(Name:="NowPlayingMediaItem", [Namespace]:="http://LanraLor.com/WebService/2009/07"),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "3.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Public Class NowPlayingMediaItem
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject
        
        ''' <summary>
        ''' Starts as Nothing. On deserialization the serializer puts here any elements of the
        ''' incoming XML that this contract does not declare, and writes them out again when the
        ''' same object is serialized, so extra data from a newer peer survives a round trip.
        ''' Assigning a new value or Nothing through ExtensionData throws that data away.
        ''' </summary>
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        Private ControlsField As Integer
        
        Private MediaItemField As MediaItem
        
        Private ProgressField As Integer
        
        Private QueueCountField As Integer
        
        Private QueueDurationField As Integer
        
        Private QueueProgressField As Integer
        
        Private QueueSongIndexField As Integer
        
        Private RepeatModeField As Integer
        
        Private ShuffleModeField As Boolean
        
        Private SourceLockedByZoneIDField As Integer
        
        Private StatusField As Integer
        
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                ' The serializer calls this setter itself. Code that copies one instance into
                ' another must carry ExtensionData across as well, or the undeclared elements are
                ' lost in the copy.
                Me.extensionDataField = value
            End Set
        End Property
        
        ''' <summary>
        ''' The DataMember attribute sets no Name or Order, so the element is named after the
        ''' property and written in alphabetical order of names. Renaming a property changes both
        ''' its element name and its position, and a peer still using the old contract then no
        ''' longer matches it.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Controls() As Integer
            Get
                Return Me.ControlsField
            End Get
            Set
                Me.ControlsField = value
            End Set
        End Property
        
        ''' <summary>
        ''' IsRequired is not set, so this is Nothing when the incoming XML leaves the element out
        ''' or marks it nil. Callers must test for Nothing before reading the item's members.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property MediaItem() As MediaItem
            Get
                Return Me.MediaItemField
            End Get
            Set
                Me.MediaItemField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Stored exactly as given, with no check against QueueDuration or any other field. The
        ''' class fixes no unit, so producer and consumer must agree on one.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Progress() As Integer
            Get
                Return Me.ProgressField
            End Get
            Set
                Me.ProgressField = value
            End Set
        End Property
        
        ''' <summary>
        ''' An omitted element deserializes as 0, which cannot be told apart from an empty queue
        ''' that was sent explicitly.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property QueueCount() As Integer
            Get
                Return Me.QueueCountField
            End Get
            Set
                Me.QueueCountField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property QueueDuration() As Integer
            Get
                Return Me.QueueDurationField
            End Get
            Set
                Me.QueueDurationField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property QueueProgress() As Integer
            Get
                Return Me.QueueProgressField
            End Get
            Set
                Me.QueueProgressField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Nothing here keeps QueueSongIndex below QueueCount or QueueProgress within
        ''' QueueDuration. A reader that uses one value to index or scale by another has to check
        ''' the pair itself.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property QueueSongIndex() As Integer
            Get
                Return Me.QueueSongIndexField
            End Get
            Set
                Me.QueueSongIndexField = value
            End Set
        End Property
        
        ''' <summary>
        ''' An opaque Integer code that is stored and returned unchanged, so any Integer value,
        ''' negative ones included, passes through.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property RepeatMode() As Integer
            Get
                Return Me.RepeatModeField
            End Get
            Set
                Me.RepeatModeField = value
            End Set
        End Property
        
        ''' <summary>
        ''' An omitted element leaves False, the Boolean default, so a missing value reads the same
        ''' as shuffle switched off.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ShuffleMode() As Boolean
            Get
                Return Me.ShuffleModeField
            End Get
            Set
                Me.ShuffleModeField = value
            End Set
        End Property
        
        ''' <summary>
        ''' An omitted element also produces 0, so 0 on its own does not show whether the peer
        ''' actually sent a zone ID.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property SourceLockedByZoneID() As Integer
            Get
                Return Me.SourceLockedByZoneIDField
            End Get
            Set
                Me.SourceLockedByZoneIDField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Like the other integer codes here, Status is not range-checked, so callers comparing it
        ''' against known values need a branch for values they do not recognise.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Status() As Integer
            Get
                Return Me.StatusField
            End Get
            Set
                Me.StatusField = value
            End Set
        End Property
    End Class
    
    '''<summary>
    '''Now playing media item context.
    '''</summary>
    <System.Runtime.Serialization.DataContractAttribute(Name:="NowPlayingMediaItem2", [Namespace]:="http://LanraLor.com/WebService/2009/07"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "3.0.0.0")>  _
    Public Class NowPlayingMediaItem2
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject
        
        ''' <summary>
        ''' Repeats NowPlayingMediaItem's members, adds Duration, NextSong and SourceLockedByZone,
        ''' and uses MediaItem2 in place of MediaItem. The two classes have different contract
        ''' names, so the serializer treats them as separate XML types and one cannot be read as the
        ''' other.
        ''' </summary>
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        Private ControlsField As Integer
        
        ''' <summary>
        ''' Progress can be subtracted from this, provided both use the same unit: for example, 240
        ''' and 90 give 150 remaining. Nothing prevents Progress from exceeding Duration, so the
        ''' difference can be negative.
        ''' </summary>
        Private DurationField As Integer
        
        Private MediaItemField As MediaItem2
        
        ''' <summary>
        ''' A plain string that is Nothing when omitted. The serializer writes it as escaped text,
        ''' so any characters are allowed.
        ''' </summary>
        Private NextSongField As String
        
        Private ProgressField As Integer
        
        Private QueueCountField As Integer
        
        Private QueueDurationField As Integer
        
        Private QueueProgressField As Integer
        
        Private QueueSongIndexField As Integer
        
        Private RepeatModeField As Integer
        
        Private ShuffleModeField As Boolean
        
        ''' <summary>
        ''' SourceLockedByZone and SourceLockedByZoneID are set independently, and nothing keeps the
        ''' string consistent with the number. Code that updates one should update the other.
        ''' </summary>
        Private SourceLockedByZoneField As String
        
        Private SourceLockedByZoneIDField As Integer
        
        Private StatusField As Integer
        
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Controls() As Integer
            Get
                Return Me.ControlsField
            End Get
            Set
                Me.ControlsField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Duration() As Integer
            Get
                Return Me.DurationField
            End Get
            Set
                Me.DurationField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property MediaItem() As MediaItem2
            Get
                ' Returns the stored MediaItem2 reference itself, so changes a caller makes to it
                ' are seen by this object and are serialized with it.
                Return Me.MediaItemField
            End Get
            Set
                Me.MediaItemField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property NextSong() As String
            Get
                Return Me.NextSongField
            End Get
            Set
                Me.NextSongField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Progress() As Integer
            Get
                Return Me.ProgressField
            End Get
            Set
                Me.ProgressField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property QueueCount() As Integer
            Get
                Return Me.QueueCountField
            End Get
            Set
                Me.QueueCountField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property QueueDuration() As Integer
            Get
                Return Me.QueueDurationField
            End Get
            Set
                Me.QueueDurationField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property QueueProgress() As Integer
            Get
                Return Me.QueueProgressField
            End Get
            Set
                Me.QueueProgressField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property QueueSongIndex() As Integer
            Get
                Return Me.QueueSongIndexField
            End Get
            Set
                Me.QueueSongIndexField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property RepeatMode() As Integer
            Get
                Return Me.RepeatModeField
            End Get
            Set
                Me.RepeatModeField = value
            End Set
        End Property
        
        '''<summary>
        '''Whether shuffle is enabled.
        '''</summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ShuffleMode() As Boolean
            Get
                Return Me.ShuffleModeField
            End Get
            Set
                Me.ShuffleModeField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property SourceLockedByZone() As String
            Get
                Return Me.SourceLockedByZoneField
            End Get
            Set
                Me.SourceLockedByZoneField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property SourceLockedByZoneID() As Integer
            Get
                Return Me.SourceLockedByZoneIDField
            End Get
            Set
                Me.SourceLockedByZoneIDField = value
            End Set
        End Property
        
        '''<summary>
        '''Playback status.
        '''</summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Status() As Integer
            Get
                Return Me.StatusField
            End Get
            Set
                Me.StatusField = value
            End Set
        End Property
    End Class
    
    '''<summary>
    '''Media Item values.
    '''</summary>
    <System.Runtime.Serialization.DataContractAttribute(Name:="MediaItem2", [Namespace]:="http://LanraLor.com/WebService/2009/07"),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "3.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Public Class MediaItem2
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject
        
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' Nothing when the element is absent, and an empty array when it is present with no
        ''' entries, so readers must handle both cases before looping.
        ''' </summary>
        Private AttributesField() As KeyValueElem
        
        ''' <summary>
        ''' Held as an ordinary string. The serializer escapes it as text and never parses it, so a
        ''' malformed XML fragment travels unchanged and fails only where a caller parses it.
        ''' </summary>
        Private DisplayXMLField As String
        
        ''' <summary>
        ''' An Integer passed through unchanged; the class gives its bits no meaning and tests none
        ''' of them.
        ''' </summary>
        Private FlagsField As Integer
        
        Private IDField As String
        
        ''' <summary>
        ''' Each MediaItem2 can hold further MediaItem2 values, so one instance is the root of a
        ''' tree that is serialized depth first. The contract does not set IsReference, so an
        ''' instance reachable by two paths is written twice, and an item that contains itself,
        ''' directly or deeper, makes serialization fail.
        ''' </summary>
        Private MediaItemsField() As MediaItem2
        
        Private NameField As String
        
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Attributes() As KeyValueElem()
            Get
                ' Returns the stored array itself, not a copy, so changing its elements changes
                ' this object and anything else sharing that array.
                Return Me.AttributesField
            End Get
            Set
                Me.AttributesField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property DisplayXML() As String
            Get
                Return Me.DisplayXMLField
            End Get
            Set
                Me.DisplayXMLField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Flags() As Integer
            Get
                Return Me.FlagsField
            End Get
            Set
                Me.FlagsField = value
            End Set
        End Property
        
        ''' <summary>
        ''' A string with no format or uniqueness check, so two items in the same MediaItems array
        ''' may carry the same ID.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ID() As String
            Get
                Return Me.IDField
            End Get
            Set
                Me.IDField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property MediaItems() As MediaItem2()
            Get
                Return Me.MediaItemsField
            End Get
            Set
                Me.MediaItemsField = value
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
    End Class
    
    <System.Runtime.Serialization.DataContractAttribute(Name:="Artwork", [Namespace]:="http://LanraLor.com/WebService/2009/07"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "3.0.0.0")>  _
    Public Class Artwork
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject
        
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' Kept as a string with no format check. Nothing relates it to Data, so a changed image
        ''' needs its ID managed by the caller.
        ''' </summary>
        Private ArtworkIDField As String
        
        ''' <summary>
        ''' The serializer writes these bytes as base64 text, which grows the payload by about a
        ''' third: 30,000 bytes become 40,000 characters.
        ''' </summary>
        Private DataField() As Byte
        
        ''' <summary>
        ''' Height and Width are stored apart from Data and are never checked against it. The class
        ''' decodes nothing, so these dimensions may disagree with the image bytes.
        ''' </summary>
        Private HeightField As Integer
        
        ''' <summary>
        ''' An opaque Integer code that is stored as given; the class does not inspect Data to
        ''' confirm it.
        ''' </summary>
        Private TypeField As Integer
        
        Private WidthField As Integer
        
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ArtworkID() As String
            Get
                Return Me.ArtworkIDField
            End Get
            Set
                Me.ArtworkIDField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Data() As Byte()
            Get
                Return Me.DataField
            End Get
            Set
                ' Stores the caller's array reference. Later writes by the caller to that array
                ' show up in what is serialized.
                Me.DataField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Height() As Integer
            Get
                Return Me.HeightField
            End Get
            Set
                Me.HeightField = value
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
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Width() As Integer
            Get
                Return Me.WidthField
            End Get
            Set
                Me.WidthField = value
            End Set
        End Property
    End Class
    
    <System.Runtime.Serialization.DataContractAttribute(Name:="IPMulticastGroupInfo", [Namespace]:="http://LanraLor.com/WebService/2009/07"),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "3.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Public Class IPMulticastGroupInfo
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject
        
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' Kept as text and never parsed, so an address in the wrong form is only detected by code
        ''' that parses it.
        ''' </summary>
        Private IPAddressField As String
        
        ''' <summary>
        ''' No range check: values outside 0 to 65535 are stored and sent as given. For example,
        ''' 70000 survives here, but an IPEndPoint built from it throws ArgumentOutOfRangeException.
        ''' </summary>
        Private PortNumberField As Integer
        
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property IPAddress() As String
            Get
                Return Me.IPAddressField
            End Get
            Set
                Me.IPAddressField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property PortNumber() As Integer
            Get
                Return Me.PortNumberField
            End Get
            Set
                Me.PortNumberField = value
            End Set
        End Property
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="BrowserInfo", [Namespace]:="http://LanraLor.com/WebService/2009/07"),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "3.0.0.0")>  _
    Public Class BrowserInfo
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject
        
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' Height and Width are independent Integers, and zero or negative sizes are accepted
        ''' unchanged.
        ''' </summary>
        Private HeightField As Integer
        
        ''' <summary>
        ''' Defaults to False when the element is omitted, so an older sender that never sets it
        ''' reads as not touch-enabled.
        ''' </summary>
        Private TouchEnabledField As Boolean
        
        ''' <summary>
        ''' Kept as a String rather than a Uri, so it is never parsed or checked for a scheme or
        ''' host.
        ''' </summary>
        Private URLField As String
        
        Private WidthField As Integer
        
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Height() As Integer
            Get
                Return Me.HeightField
            End Get
            Set
                Me.HeightField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property TouchEnabled() As Boolean
            Get
                Return Me.TouchEnabledField
            End Get
            Set
                Me.TouchEnabledField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property URL() As String
            Get
                Return Me.URLField
            End Get
            Set
                Me.URLField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Width() As Integer
            Get
                Return Me.WidthField
            End Get
            Set
                Me.WidthField = value
            End Set
        End Property
    End Class
    
    '''<summary>
    '''The NowPlayingQueue is an array of MediaItems and a current song index.
    '''</summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "3.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="NowPlayingQueue", [Namespace]:="http://LanraLor.com/WebService/2009/07"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Public Class NowPlayingQueue
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject
        
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' The array can be shorter than the whole queue. If it holds the items from StartIndex
        ''' onward, element i is queue position StartIndex + i.
        ''' </summary>
        Private MediaItemsField() As MediaItem
        
        Private QueueCountField As Integer
        
        ''' <summary>
        ''' Not checked against QueueCount or against the returned array. Code that indexes
        ''' MediaItems with it must first subtract StartIndex and bounds-check the result.
        ''' </summary>
        Private QueueSongIndexField As Integer
        
        ''' <summary>
        ''' Worked case, assuming the array starts at StartIndex: with StartIndex 10, a 5-element
        ''' array and QueueSongIndex 12, the current item is element 12 - 10 = 2. A QueueSongIndex
        ''' of 20 gives 10, which is past the array, so that item is not in this window.
        ''' </summary>
        Private StartIndexField As Integer
        
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        '''<summary>
        '''A selection of media items from the queue.
        '''</summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property MediaItems() As MediaItem()
            Get
                Return Me.MediaItemsField
            End Get
            Set
                Me.MediaItemsField = value
            End Set
        End Property
        
        '''<summary>
        '''The number of media items in the entire queue.
        '''</summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property QueueCount() As Integer
            Get
                Return Me.QueueCountField
            End Get
            Set
                Me.QueueCountField = value
            End Set
        End Property
        
        '''<summary>
        '''The index of the current media item.
        '''</summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property QueueSongIndex() As Integer
            Get
                Return Me.QueueSongIndexField
            End Get
            Set
                Me.QueueSongIndexField = value
            End Set
        End Property
        
        '''<summary>
        '''The requested start index.
        '''</summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property StartIndex() As Integer
            Get
                Return Me.StartIndexField
            End Get
            Set
                Me.StartIndexField = value
            End Set
        End Property
    End Class
    
    '''<summary>
    '''The NowPlayingQueue2 is an array of MediaItem2's and a current song index.
    '''</summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "3.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="NowPlayingQueue2", [Namespace]:="http://LanraLor.com/WebService/2009/07")>  _
    Public Class NowPlayingQueue2
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject
        
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' Uses the same windowing as NowPlayingQueue, but with MediaItem2 elements, which can also
        ''' carry child items, Attributes and DisplayXML.
        ''' </summary>
        Private MediaItemsField() As MediaItem2
        
        Private QueueCountField As Integer
        
        Private QueueSongIndexField As Integer
        
        Private StartIndexField As Integer
        
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        '''<summary>
        '''A selection of media items from the queue.
        '''</summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property MediaItems() As MediaItem2()
            Get
                Return Me.MediaItemsField
            End Get
            Set
                Me.MediaItemsField = value
            End Set
        End Property
        
        '''<summary>
        '''The number of media items in the entire queue.
        '''</summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property QueueCount() As Integer
            Get
                Return Me.QueueCountField
            End Get
            Set
                Me.QueueCountField = value
            End Set
        End Property
        
        '''<summary>
        '''The index of the current media item.
        '''</summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property QueueSongIndex() As Integer
            Get
                Return Me.QueueSongIndexField
            End Get
            Set
                Me.QueueSongIndexField = value
            End Set
        End Property
        
        '''<summary>
        '''The requested start index.
        '''</summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property StartIndex() As Integer
            Get
                Return Me.StartIndexField
            End Get
            Set
                Me.StartIndexField = value
            End Set
        End Property
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="CTPlaylistInfo", [Namespace]:="http://LanraLor.com/WebService/2009/07"),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "3.0.0.0")>  _
    Public Class CTPlaylistInfo
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject
        
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' Defaults to False when omitted; the class attaches no behaviour to it.
        ''' </summary>
        Private DynamicField As Boolean
        
        Private NameField As String
        
        ''' <summary>
        ''' A string identifier with no format check. WakeupScheduleItem also carries a PlaylistID
        ''' string, and nothing in either class links the two.
        ''' </summary>
        Private PlaylistIDField As String
        
        ''' <summary>
        ''' These fields are separate from the RepeatMode and ShuffleMode of the now-playing
        ''' classes, and nothing keeps them in step.
        ''' </summary>
        Private RepeatModeField As Integer
        
        Private ShuffleModeField As Boolean
        
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Dynamic() As Boolean
            Get
                Return Me.DynamicField
            End Get
            Set
                Me.DynamicField = value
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
        Public Property PlaylistID() As String
            Get
                Return Me.PlaylistIDField
            End Get
            Set
                Me.PlaylistIDField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property RepeatMode() As Integer
            Get
                Return Me.RepeatModeField
            End Get
            Set
                Me.RepeatModeField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ShuffleMode() As Boolean
            Get
                Return Me.ShuffleModeField
            End Get
            Set
                Me.ShuffleModeField = value
            End Set
        End Property
    End Class
    
    '''<summary>
    '''Contains the array of imageIDs in the list and the total list count.
    '''</summary>
    <System.Runtime.Serialization.DataContractAttribute(Name:="ImageCacheInfo", [Namespace]:="http://LanraLor.com/WebService/2009/07"),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "3.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Public Class ImageCacheInfo
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject
        
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' The ID count is stored apart from TotalItems, so the array may hold fewer entries than
        ''' the total. For example, 20 IDs with TotalItems 200 tell a caller that this array covers
        ''' 20 of the 200 items. The array is Nothing when the element is omitted.
        ''' </summary>
        Private ImageIDListField() As String
        
        Private TotalItemsField As Integer
        
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ImageIDList() As String()
            Get
                Return Me.ImageIDListField
            End Get
            Set
                Me.ImageIDListField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property TotalItems() As Integer
            Get
                Return Me.TotalItemsField
            End Get
            Set
                Me.TotalItemsField = value
            End Set
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "3.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="WakeupScheduleItem", [Namespace]:="http://LanraLor.com/WebService/2009/07"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Public Class WakeupScheduleItem
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject
        
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' Stored as one opaque Integer; the class does not split it into separate days.
        ''' </summary>
        Private DaysOfTheWeekField As Integer
        
        Private EnabledField As Boolean
        
        ''' <summary>
        ''' EndTime and EndVolume are stored and serialized whatever this flag holds, and readers
        ''' decide from it whether to use them.
        ''' </summary>
        Private EnabledEndTimeField As Boolean
        
        ''' <summary>
        ''' Nothing when omitted. A reader should test for Nothing before reading Hour or Minute,
        ''' even when EnabledEndTime is True, because nothing ties the two together.
        ''' </summary>
        Private EndTimeField As TimeSetting
        
        ''' <summary>
        ''' StartVolume and EndVolume are independent Integers with no bounds, so EndVolume may be
        ''' lower than, equal to or higher than StartVolume.
        ''' </summary>
        Private EndVolumeField As Integer
        
        Private NameField As String
        
        Private PlaylistIDField As String
        
        ''' <summary>
        ''' An Integer with no range check; an omitted element reads as 0.
        ''' </summary>
        Private SourceIDField As Integer
        
        ''' <summary>
        ''' Nothing when omitted, so callers must check it before reading the hour and minute.
        ''' </summary>
        Private StartTimeField As TimeSetting
        
        Private StartVolumeField As Integer
        
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property DaysOfTheWeek() As Integer
            Get
                Return Me.DaysOfTheWeekField
            End Get
            Set
                Me.DaysOfTheWeekField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Enabled() As Boolean
            Get
                Return Me.EnabledField
            End Get
            Set
                Me.EnabledField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property EnabledEndTime() As Boolean
            Get
                Return Me.EnabledEndTimeField
            End Get
            Set
                Me.EnabledEndTimeField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property EndTime() As TimeSetting
            Get
                Return Me.EndTimeField
            End Get
            Set
                Me.EndTimeField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property EndVolume() As Integer
            Get
                Return Me.EndVolumeField
            End Get
            Set
                Me.EndVolumeField = value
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
        Public Property PlaylistID() As String
            Get
                Return Me.PlaylistIDField
            End Get
            Set
                Me.PlaylistIDField = value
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
        Public Property StartTime() As TimeSetting
            Get
                Return Me.StartTimeField
            End Get
            Set
                Me.StartTimeField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property StartVolume() As Integer
            Get
                Return Me.StartVolumeField
            End Get
            Set
                Me.StartVolumeField = value
            End Set
        End Property
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="TimeSetting", [Namespace]:="http://LanraLor.com/WebService/2009/07"),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "3.0.0.0")>  _
    Public Class TimeSetting
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject
        
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' Hour and Minute have no range check and carry no date or time zone, so Hour 25 or Minute
        ''' 75 is kept as given. To order two settings, a caller can compare Hour * 60 + Minute:
        ''' 7:30 gives 450 and 22:05 gives 1325.
        ''' </summary>
        Private HourField As Integer
        
        Private MinuteField As Integer
        
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Hour() As Integer
            Get
                Return Me.HourField
            End Get
            Set
                Me.HourField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Minute() As Integer
            Get
                Return Me.MinuteField
            End Get
            Set
                Me.MinuteField = value
            End Set
        End Property
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "3.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="ZoneGroupItem", [Namespace]:="http://LanraLor.com/WebService/2009/07")>  _
    Public Class ZoneGroupItem
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject
        
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' Defaults to False when omitted; the class itself enforces no lock.
        ''' </summary>
        Private KeypadLockField As Boolean
        
        ''' <summary>
        ''' Each ZoneGroupItem holds its own Master flag, so nothing here ensures that a list of
        ''' items has exactly one master. Callers that need exactly one must check the list.
        ''' </summary>
        Private MasterField As Boolean
        
        ''' <summary>
        ''' A signed Integer with no bounds, so negative values pass through; the class applies it
        ''' to no volume.
        ''' </summary>
        Private VolumeAdjustmentField As Integer
        
        ''' <summary>
        ''' Nothing here compares ZoneID values, so a list may contain duplicates, and an omitted
        ''' element reads as 0.
        ''' </summary>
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
        Public Property KeypadLock() As Boolean
            Get
                Return Me.KeypadLockField
            End Get
            Set
                Me.KeypadLockField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Master() As Boolean
            Get
                Return Me.MasterField
            End Get
            Set
                Me.MasterField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property VolumeAdjustment() As Integer
            Get
                Return Me.VolumeAdjustmentField
            End Get
            Set
                Me.VolumeAdjustmentField = value
            End Set
        End Property
        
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
