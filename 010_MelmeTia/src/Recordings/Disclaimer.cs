using System.IO;
using LandaRen.Core.Utilities;
using LandaRen.TraceVoice.Lib;

namespace MelmeTia.Recordings
{
    /// <summary>
    /// The disclaimer message played to the caller: file, volume and automatic play come from the settings.
    /// </summary>
    public class Disclaimer
    {
        public const string DEFAULT_DISCLAIMER_FILE = "disclaimer.wav";

        public Disclaimer()
        {
            SettingsManager settings = new SettingsManager(SettingsManager.AppSettingsPath);
            string selectedFile = settings.GetSetting(UserSettingsEnum.SelectedDisclaimerFile.ToString(), string.Empty);
            if (string.IsNullOrEmpty(selectedFile))
            {
                selectedFile = DEFAULT_DISCLAIMER_FILE;
            }
            FileName = Path.Combine(Utility.DisclaimerDirectory.FullName, selectedFile);
            DisclaimerVolume = (short)settings.GetSetting(UserSettingsEnum.DisclaimerVolume.ToString(), 100);
            PlayDisclaimerAutomatically = settings.GetSetting(UserSettingsEnum.PlayDisclaimerAutomatically.ToString(), "False").ToBool();
        }

        public string FileName { get; set; }

        public short DisclaimerVolume { get; set; }

        public bool PlayDisclaimerAutomatically { get; set; }
    }
}
