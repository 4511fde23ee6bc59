// Stand-in for USBLib.USB (USB device enumeration, a device; not served by any registry). There is no USB
// bus to read here: it reports as connected the devices named in its own setting, the environment variable
// USBLIB_DEVICES, one device per ';'-separated entry written Name|Product|InstanceID
// (e.g. "USB Audio Device|USB_P2PC Adapter|USB\VID_0BF2&PID_3550\1"). Unset, no device is connected.
using System;
using System.Collections.Generic;

namespace USBLib
{
    public static class USB
    {
        public const string DEVICES_VARIABLE = "USBLIB_DEVICES";

        public class USBDevice
        {
            public string Name { get; set; }
            public string Product { get; set; }
            public string InstanceID { get; set; }
        }

        public static List<USBDevice> GetConnectedDevices()
        {
            var devices = new List<USBDevice>();
            string setting = Environment.GetEnvironmentVariable(DEVICES_VARIABLE) ?? string.Empty;

            foreach (string entry in setting.Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries))
            {
                string[] parts = entry.Split('|');
                devices.Add(new USBDevice
                {
                    Name = parts[0].Trim(),
                    Product = parts.Length > 1 ? parts[1].Trim() : parts[0].Trim(),
                    InstanceID = parts.Length > 2 ? parts[2].Trim() : string.Empty
                });
            }

            return devices;
        }
    }
}
