using System;
using System.Linq;
using USBLib;

namespace LandaRen.TraceVoice.Lib
{
  public class Adapter
  {
    public string DeviceName { get; set; }
    public string OutputDeviceName { get; set; }
    
    /// <summary>
    /// Returns TRUE if a USB device with a <paramref name="deviceName"/> is physically connected to the workstation.
    /// </summary>
    /// <param name="deviceName">Complete or partial <see cref="USBLib.USB.USBDevice.Name"/> or <see cref="USBLib.USB.USBDevice.Product"/> of the device.</param>
    public static bool IsDeviceConnected(string deviceName)
    {
      bool isAdapterConnected = false;
      foreach (USB.USBDevice device in USB.GetConnectedDevices())
      {
        if (device.Name.Contains(deviceName) || device.Product.Contains(deviceName))
          isAdapterConnected = true;
      }
      return isAdapterConnected;
    }

    /// <summary>
    /// Identifies the Hardware Adapter (device firmware) via the USB Product Id and sets <paramref name="deviceName"/>
    /// </summary>
    /// <param name="deviceName">USB DeviceName of the Adapter</param>
    /// <returns>The firmware type of the Adapter found and sets device name <paramref name="deviceName"/>.  NotFound if Adapter not found</returns>
    public static AdapterTypeEnum IsAdapterGeneric(out string deviceName)
    {
      SettingsManager settingsManager = new SettingsManager(SettingsManager.AppSettingsPath);

      string selectedAdapter = settingsManager.GetSetting(UserSettingsEnum.RecordingSource.ToString(), string.Empty);

      deviceName = string.Empty;

      if (selectedAdapter.Contains("USB_P2PC"))
      {
        foreach (var device in USB.GetConnectedDevices())
        {
          string instanceID = device.InstanceID;
          if (instanceID.Contains(@"VID_0BF2&PID_3550"))
          {
            deviceName = device.Product;
            return AdapterTypeEnum.NewAdapterFirmware;
          }
          else if (instanceID.Contains(@"VID_0BF2&PID_3556"))
          {
            deviceName = device.Product;
            return AdapterTypeEnum.OldAdapterFirmware;
          }
        }

      }
      return AdapterTypeEnum.NotFound;
    }
  }
}
