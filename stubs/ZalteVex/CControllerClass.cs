// Stand-in for the controller card's COM class (the XL sound card and its driver), which can't be
// had here. It keeps the card's state in memory so the driver in 006 runs: the driver loads, one
// controller answers with its ID, and every call is recorded in Calls and in the zone table.
using System.Collections.Generic;

namespace ZalteVex
{
    /// <summary>
    /// Imitates the controller in memory. The control and set methods add a line to the static
    /// Calls list through Record, while the query methods fill in fixed values and record nothing.
    /// Calls, Zones and TriggerOuts are static, so every instance shares them, and Zones and
    /// TriggerOuts are updated under the same lock as Calls.
    /// </summary>
    public class CControllerClass : CController
    {
#pragma warning disable CS0067 // the card raises these; nothing here does
        public event _IControllerEvents_NotifyHardwareEventEventHandler NotifyHardwareEvent;
        public event _IControllerEvents_NotifyTriggerInEventEventHandler NotifyTriggerInEvent;
#pragma warning restore CS0067

        /// <summary>Every call made on any card, oldest first, as "Name p1 p2 ...".</summary>
        public static readonly List<string> Calls = new List<string>();
        /// <summary>The last ZONE_INFO written for each zone.</summary>
        public static readonly Dictionary<short, ZONE_INFO> Zones = new Dictionary<short, ZONE_INFO>();
        /// <summary>Trigger outputs as last set, by trigger ID.</summary>
        public static readonly Dictionary<short, short> TriggerOuts = new Dictionary<short, short>();

        private static void Record(string call, params object[] args)
        {
            lock (Calls) { Calls.Add(call + (args.Length > 0 ? " " + string.Join(" ", args) : "")); }
        }

        public void InitDriver(ref short ReturnStatus) { Record("InitDriver"); ReturnStatus = 0; }
        public void GetNumberControllers(ref int NumberControllers) { NumberControllers = 1; }
        public void GetSystemInfo(short ControllerID, ref CONTROLLER_CONFIG SystemInfo)
        {
            SystemInfo.hwStatus = 0;
            SystemInfo.fwMajorVersion = 1;
            SystemInfo.fwMinorVersion = 0;
            SystemInfo.numUnits = 1;
            SystemInfo.numInternalSources = 4;
            SystemInfo.hwControllerType = 0;
        }
        public void GetID(short ControllerID, ref ID_DATA ID)
        {
            byte[] name = System.Text.Encoding.ASCII.GetBytes("LanraLorXL\0");
            if (ID.Data == null || ID.Data.Length < name.Length) ID.Data = new byte[21];
            System.Array.Copy(name, ID.Data, name.Length);
        }
        public void SetReadWriteDelays(short ControllerID, int TxWaitTime, int RxWaitTime) { Record("SetReadWriteDelays", ControllerID, TxWaitTime, RxWaitTime); }
        public void GetTriggerIn(short ControllerID, short TriggerInID, ref int TriggerInValue) { TriggerInValue = 0; }
        public void GetLastError(ref int LastError) { LastError = 0; }
        public void Reset(short ControllerID) { Record("Reset", ControllerID); }
        public void SendIR(short ControllerID, short IRCode) { Record("SendIR", ControllerID, IRCode); }
        public void SetAllOff(short ControllerID) { Record("SetAllOff", ControllerID); }
        public void SetBass(short ControllerID, short ZoneID, short Bass) { Record("SetBass", ControllerID, ZoneID, Bass); }
        public void SetTreble(short ControllerID, short ZoneID, short Treble) { Record("SetTreble", ControllerID, ZoneID, Treble); }
        public void SetLoudnessCompensation(short ControllerID, short ZoneID, short Loudness) { Record("SetLoudnessCompensation", ControllerID, ZoneID, Loudness); }
        public void SetTriggerOut(short ControllerID, short TriggerOutID, short TriggerOutValue)
        {
            Record("SetTriggerOut", ControllerID, TriggerOutID, TriggerOutValue);
            lock (Calls) { TriggerOuts[TriggerOutID] = TriggerOutValue; }
        }
        public void SetTriggerOutMode(short ControllerID, short ExpansionBoxID, short Mode) { Record("SetTriggerOutMode", ControllerID, ExpansionBoxID, Mode); }
        public void SetVolume(short ControllerID, short ZoneID, short VolumeLeft, short VolumeRight) { Record("SetVolume", ControllerID, ZoneID, VolumeLeft, VolumeRight); }
        public void SetZoneInfo(short ControllerID, short ZoneID, ZONE_INFO ZoneInfo)
        {
            Record("SetZoneInfo", ControllerID, ZoneID, ZoneInfo.SourceID, ZoneInfo.VolumeLeft, ZoneInfo.VolumeRight);
            lock (Calls) { Zones[ZoneID] = ZoneInfo; }
        }
        public void UpdateFirmware(short ControllerID, string FileName, short Options) { Record("UpdateFirmware", ControllerID, FileName, Options); }
        public void Shutdown(short ControllerID) { Record("Shutdown", ControllerID); }
    }
}
