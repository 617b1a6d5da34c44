#pragma warning disable CS1591

namespace ZalteVex
{
    /// <summary>
    /// Being IDispatch-only, its methods are reached by DispId rather than by vtable slot, so the
    /// DispId values must match the event source's; renaming a method does not change binding, but
    /// changing a DispId does.
    /// </summary>
    [global::System.Runtime.InteropServices.ComImportAttribute]
    [global::System.Runtime.InteropServices.TypeLibTypeAttribute(global::System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable)]
    [global::System.Runtime.InteropServices.GuidAttribute("CA46A504-D72E-4FAC-8390-D8F83F1F1312")]
    [global::System.Runtime.InteropServices.InterfaceTypeAttribute(global::System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)]
    public interface _IControllerEvents
    {
        /// <summary>
        /// Both arguments are 16-bit, matching the NotifyHardwareEvent delegate below, so a handler
        /// cannot receive codes outside -32768..32767.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(1)]
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void NotifyHardwareEvent([global::System.Runtime.InteropServices.InAttribute] short ControllerID, [global::System.Runtime.InteropServices.InAttribute] short HardwareEventCode);
        /// <summary>
        /// Same argument order as the NotifyTriggerInEvent delegate: controller, trigger input,
        /// value.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(2)]
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void NotifyTriggerInEvent([global::System.Runtime.InteropServices.InAttribute] short ControllerID, [global::System.Runtime.InteropServices.InAttribute] short TriggerInID, [global::System.Runtime.InteropServices.InAttribute] short TriggerInValue);
    }

    // Event interface ZalteVex._IControllerEvents
    [global::System.Runtime.InteropServices.ComVisible(false)]
    public delegate void _IControllerEvents_NotifyHardwareEventEventHandler([global::System.Runtime.InteropServices.InAttribute] short ControllerID, [global::System.Runtime.InteropServices.InAttribute] short HardwareEventCode);

    // Event interface ZalteVex._IControllerEvents
    [global::System.Runtime.InteropServices.ComVisible(false)]
    public delegate void _IControllerEvents_NotifyTriggerInEventEventHandler([global::System.Runtime.InteropServices.InAttribute] short ControllerID, [global::System.Runtime.InteropServices.InAttribute] short TriggerInID, [global::System.Runtime.InteropServices.InAttribute] short TriggerInValue);
    /// <summary>
    /// Status block the card fills in GetSystemInfo; hwStatus is 0 when the card reports no fault.
    /// </summary>
    [global::System.Runtime.InteropServices.StructLayoutAttribute(global::System.Runtime.InteropServices.LayoutKind.Sequential, Pack = 4)]
    public struct CONTROLLER_CONFIG
    {
        /// <summary>
        /// Sequential layout makes field order part of the contract: six 2-byte fields take 12
        /// bytes with no padding, since none needs more than 2-byte alignment, so reordering or
        /// inserting a field shifts every value after it.
        /// </summary>
        public short hwStatus;
        public short fwMajorVersion;
        public short fwMinorVersion;
        public short numUnits;
        public short numInternalSources;
        public short hwControllerType;
    }

    /// <summary>
    /// Identification bytes returned by GetID; the caller allocates Data before the call.
    /// </summary>
    public struct ID_DATA
    {
        /// <summary>
        /// default(ID_DATA) leaves Data null, so a struct passed without assigning an array carries
        /// no buffer.
        /// </summary>
        public byte[] Data;
    }

    /// <summary>
    /// One zone's whole setting, written at once by SetZoneInfo.
    /// </summary>
    public struct ZONE_INFO
    {
        /// <summary>
        /// Every setting is a short, so values wider than 16 bits cannot be expressed in one zone
        /// write.
        /// </summary>
        public short SourceID;
        public short VolumeLeft;
        public short VolumeRight;
        public short Bass;
        public short Treble;
        public short Gain;
        public short LoudnessCompensation;
    }

    /// <summary>
    /// The controller as its callers hold it: the calls and the events together; every call
    /// reports its result through GetLastError. CControllerClass implements it.
    /// </summary>
    public interface CController : _IControllerEvents_Event
    {
        /// <summary>
        /// Results come back through ref parameters, so C# requires the caller's variable to be
        /// assigned before the call.
        /// </summary>
        void InitDriver(ref short ReturnStatus);
        void GetNumberControllers(ref int NumberControllers);
        void GetSystemInfo(short ControllerID, ref CONTROLLER_CONFIG SystemInfo);
        void GetID(short ControllerID, ref ID_DATA ID);
        void SetReadWriteDelays(short ControllerID, int TxWaitTime, int RxWaitTime);
        /// <summary>
        /// The value read here is an int, while NotifyTriggerInEvent delivers it as a short.
        /// </summary>
        void GetTriggerIn(short ControllerID, short TriggerInID, ref int TriggerInValue);
        void GetLastError(ref int LastError);
        void Reset(short ControllerID);
        void SendIR(short ControllerID, short IRCode);
        void SetAllOff(short ControllerID);
        void SetBass(short ControllerID, short ZoneID, short Bass);
        void SetTreble(short ControllerID, short ZoneID, short Treble);
        void SetLoudnessCompensation(short ControllerID, short ZoneID, short Loudness);
        void SetTriggerOut(short ControllerID, short TriggerOutID, short TriggerOutValue);
        void SetTriggerOutMode(short ControllerID, short ExpansionBoxID, short Mode);
        void SetVolume(short ControllerID, short ZoneID, short VolumeLeft, short VolumeRight);
        /// <summary>
        /// ZONE_INFO is a struct passed by value, so the call gets a copy and later edits to the
        /// caller's variable do not reach it.
        /// </summary>
        void SetZoneInfo(short ControllerID, short ZoneID, ZONE_INFO ZoneInfo);
        void UpdateFirmware(short ControllerID, string FileName, short Options);
        void Shutdown(short ControllerID);
    }

    /// <summary>
    /// The events the controller raises, as .NET events over _IControllerEvents.
    /// </summary>
    [global::System.Runtime.InteropServices.ComVisible(false)]
    public interface _IControllerEvents_Event
    {
        /// <summary>
        /// Each event carries the same arguments as the _IControllerEvents method of the same name.
        /// </summary>
        event _IControllerEvents_NotifyHardwareEventEventHandler NotifyHardwareEvent;
        event _IControllerEvents_NotifyTriggerInEventEventHandler NotifyTriggerInEvent;
    }
}
#pragma warning restore CS1591
