// Stand-in for USBLib.USB (USB device enumeration, a device; not served by any registry). There is no USB
// bus to read here: it reports as connected the devices named in its own setting, one device per
// ';'-separated entry written Name|Product|InstanceID (e.g. "USB Audio Device|USB_P2PC Adapter|USB\VID_0BF2&PID_3550\1").
// The list is the text of the file that the environment variable USBLIB_DEVICES_FILE names, read at each call,
// so a device can be unplugged (its entry removed) and plugged in again while a program runs; without that
// variable it is the environment variable USBLIB_DEVICES itself. Neither set, or no such file: no device.
using System;
using System.Collections.Generic;
using System.IO;

namespace USBLib
{
    public static class USB
    {
        public const string DEVICES_VARIABLE = "USBLIB_DEVICES";
        public const string DEVICES_FILE_VARIABLE = "USBLIB_DEVICES_FILE";

        public class USBDevice
        {
            public string Name { get; set; }
            public string Product { get; set; }
            public string InstanceID { get; set; }
        }

        public static List<USBDevice> GetConnectedDevices()
        {
            var devices = new List<USBDevice>();
            string file = Environment.GetEnvironmentVariable(DEVICES_FILE_VARIABLE);
            string setting = file == null ? Environment.GetEnvironmentVariable(DEVICES_VARIABLE) ?? string.Empty
                : File.Exists(file) ? File.ReadAllText(file).Trim() : string.Empty;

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
