#pragma warning disable CS1591

namespace ZalteVex
{
    /// <summary>
    /// COM dispatch (source) interface the controller calls back through; ComImport means the
    /// runtime binds to the existing COM type by this GUID, so the GUID must match the type library
    /// exactly.
    /// </summary>
    [global::System.Runtime.InteropServices.ComImportAttribute]
    [global::System.Runtime.InteropServices.TypeLibTypeAttribute(global::System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable)]
    [global::System.Runtime.InteropServices.GuidAttribute("CA46A504-D72E-4FAC-8390-D8F83F1F1312")]
    [global::System.Runtime.InteropServices.InterfaceTypeAttribute(global::System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)]
    public interface _IControllerEvents
    {
        /// <summary>
        /// Calls arrive by DISPID over IDispatch, not by vtable slot, so the DispId values must
        /// stay 1 and 2 and match the type library; renaming or reordering methods is harmless,
        /// changing an ID is not.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(1)]
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void NotifyHardwareEvent([global::System.Runtime.InteropServices.InAttribute] short ControllerID, [global::System.Runtime.InteropServices.InAttribute] short HardwareEventCode);
        /// <summary>
        /// Parameters are 16-bit shorts to match the COM signature; widening them breaks argument
        /// marshaling.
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
}
#pragma warning restore CS1591
