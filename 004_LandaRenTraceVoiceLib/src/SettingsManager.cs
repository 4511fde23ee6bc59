/*
 * Stores each setting as a child element of a root "settings" element in one XML file, keeps that
 * document in memory, and writes it back to disk after every save. The static path properties
 * build folders under the common application data folder and a per-user subfolder, creating any
 * that are missing on each read, so reading them has side effects. Construction loads the file; if
 * loading or the migration step throws, an empty "settings" root is used instead. On a successful
 * load without the import marker, values are copied from the per-user legacy file and the marker
 * is saved, so later instances loading the same file skip migration.
 */
using System;
using System.IO;
using System.Xml;

namespace LandaRen.TraceVoice.Lib
{
  public class SettingsManager
  {
    public const string DISCLAIMER_FOLDER_NAME = "Disclaimers";
    public const string PUBLIC_APP_FOLDER_NAME = "TraceVoice";
    /// <summary>
    /// Name of the marker setting; 1 means migration has run, and when the element is absent
    /// GetSetting's default of 0 is returned.
    /// </summary>
    public const string LEGACY_SETTINGS_IMPORTED = "LEGACY_SETTINGS_IMPORTED";

    public string SettingsFilePath = string.Empty;

    /// <summary>
    /// In-memory copy of the settings file; every GetSetting and SaveSetting without a path
    /// argument reads or changes this copy.
    /// </summary>
    private readonly XmlDocument xmlDocument = new XmlDocument();

    public static DirectoryInfo AppDirectory
    {
      get
      {
        // Concatenating string.Empty turns a null folder path into "" before Path.Combine.
        String appDir = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + string.Empty, PUBLIC_APP_FOLDER_NAME);

        if (!Directory.Exists(appDir))
        {
          Directory.CreateDirectory(appDir);
        }

        return new DirectoryInfo(appDir);
      }
    }

    public static String AppSettingsPath
    {
      get
      {
        var appSettingsPath = Path.Combine(AppDirectory.FullName, "ApplicationSettings.xml");

        if (!File.Exists(appSettingsPath))
        {
          // File.Create returns an open stream, and disposing it at once frees the handle; the new
          // file is empty, so loading it throws and the constructor falls back to an empty root.
          File.Create(appSettingsPath).Dispose();
        }

        return appSettingsPath;
      }
    }

    public static DirectoryInfo DisclaimerDirectory
    {
      get
      {
        String disclaimerDir = Path.Combine(AppDirectory?.ToString() + string.Empty, DISCLAIMER_FOLDER_NAME);

        if (!Directory.Exists(disclaimerDir))
        {
          Directory.CreateDirectory(disclaimerDir);
        }

        return new DirectoryInfo(disclaimerDir);
      }
    }

    public static DirectoryInfo UsersDirectory
    {
      get
      {
        // Yields <app folder>\Users\<current user name>, which is created on first access.
        String usersDir = Path.Combine(Path.Combine(AppDirectory.FullName, "Users"), Environment.UserName);

        if (!Directory.Exists(usersDir))
        {
          Directory.CreateDirectory(usersDir);
        }

        return new DirectoryInfo(usersDir);
      }
    }

    public User CurrentUser { get; set; }

    /// <summary>
    /// Legacy per-user file, read only during migration; getting this path also creates the user
    /// folder through UsersDirectory.
    /// </summary>
    private static String UserSettingsPath
    {
      get
      {
        return Path.Combine(UsersDirectory.FullName, "UserSettings.xml");
      }
    }

    public SettingsManager(string settingsFilePath)
    {
      try
      {
        SettingsFilePath = settingsFilePath;

        // Load throws for a missing, empty or malformed file; the catch then starts from an empty
        // root, migration is skipped for that instance, and the file is rewritten on the first
        // SaveSetting.
        xmlDocument.Load(SettingsFilePath);

        // A missing marker returns the default 0; marker text that is not numeric makes
        // Convert.ToInt32 throw, which also lands in the catch.
        if (GetSetting(LEGACY_SETTINGS_IMPORTED, 0) == 0)
        {
          MigrateLegacySettings();
        }
      }
      catch
      {
        xmlDocument.LoadXml("<settings></settings>");
      }
    }

    private void MigrateLegacySettings()
    {
      // Each known key is copied only when the legacy file holds non-empty text for it; an
      // exception stops the remaining keys and is swallowed.
      if (File.Exists(UserSettingsPath))
      {
        try
        {
          // The path overload reloads the legacy file for every key and never reads the in-memory
          // document.
          var localWebServiceUrl = GetSetting("LocalWebServiceUrl", string.Empty, UserSettingsPath);
          if (localWebServiceUrl != string.Empty)
          {
            SaveSetting("LocalWebServiceUrl", localWebServiceUrl);
          }

          var recordingSource = GetSetting("RecordingSource", string.Empty, UserSettingsPath);
          if (recordingSource != string.Empty)
          {
            SaveSetting("RecordingSource", recordingSource);
          }

          var audioOutputSource = GetSetting("AudioOutputSource", string.Empty, UserSettingsPath);
          if (audioOutputSource != string.Empty)
          {
            SaveSetting("AudioOutputSource", audioOutputSource);
          }

          var silenceTimeoutSeconds = GetSetting("SilenceTimeoutSeconds", string.Empty, UserSettingsPath);
          if (silenceTimeoutSeconds != string.Empty)
          {
            SaveSetting("SilenceTimeoutSeconds", silenceTimeoutSeconds);
          }

          var recordingReminderSeconds = GetSetting("RecordingReminderSeconds", string.Empty, UserSettingsPath);
          if (recordingReminderSeconds != string.Empty)
          {
            SaveSetting("RecordingReminderSeconds", recordingReminderSeconds);
          }

          var playDisclaimerAutomatically = GetSetting("PlayDisclaimerAutomatically", string.Empty, UserSettingsPath);
          if (playDisclaimerAutomatically != string.Empty)
          {
            SaveSetting("PlayDisclaimerAutomatically", playDisclaimerAutomatically);
          }

          var disclaimerVolume = GetSetting("DisclaimerVolume", string.Empty, UserSettingsPath);
          if (disclaimerVolume != string.Empty)
          {
            SaveSetting("DisclaimerVolume", disclaimerVolume);
          }

          var silenceThresholdLevel = GetSetting("SilenceThresholdLevel", string.Empty, UserSettingsPath);
          if (silenceThresholdLevel != string.Empty)
          {
            SaveSetting("SilenceThresholdLevel", silenceThresholdLevel);
          }

          var selectedDisclaimerFile = GetSetting("SelectedDisclaimerFile", string.Empty, UserSettingsPath);
          if (selectedDisclaimerFile != string.Empty)
          {
            SaveSetting("SelectedDisclaimerFile", selectedDisclaimerFile);
          }

          var alwaysOnTop = GetSetting("AlwaysOnTop", string.Empty, UserSettingsPath);
          if (alwaysOnTop != string.Empty)
          {
            SaveSetting("AlwaysOnTop", alwaysOnTop);
          }
        }
        catch
        {

        }
      }

      // Written even when the legacy file is absent or copying failed, so migration is attempted
      // only once per settings file; like every SaveSetting, this rewrites the whole file.
      SaveSetting(LEGACY_SETTINGS_IMPORTED, 1); // don't come back here!
    }

    public int GetSetting(string settingName, int defaultValue)
    {
      // Round-trips through the string overload: a default of 0 becomes "0", and the stored or
      // default text is parsed back; stored text that is not numeric throws FormatException.
      return Convert.ToInt32(GetSetting(settingName, Convert.ToString(defaultValue)));
    }

    public int GetSetting(string settingName, int defaultValue, string settingsPath)
    {
      return Convert.ToInt32(GetSetting(settingName, Convert.ToString(defaultValue), settingsPath));
    }

    public string GetSetting(string settingName, string defaultValue)
    {
      // The XPath is relative to the document, so settingName must be a valid element name or path
      // under the root; for a node with child elements, InnerText joins all of their text.
      XmlNode node = xmlDocument.SelectSingleNode("settings/" + settingName);
      if (node != null)
      {
        return node.InnerText;
      }

      return defaultValue;
    }

    public string GetSetting(string settingName, string defaultValue, string settingsPath)
    {
      // Loads the given file on every call, separately from the instance document; throws if the
      // file is missing or is not XML.
      XmlDocument xmlDocument = new XmlDocument();
      xmlDocument.Load(settingsPath);

      XmlNode node = xmlDocument.SelectSingleNode("settings/" + settingName);
      if (node != null)
      {
        return node.InnerText;
      }

      return defaultValue;
    }

    public void SaveSetting(string settingName, int value)
    {
      SaveSetting(settingName, Convert.ToString(value));
    }

    public void SaveSetting(string settingName, string value)
    {
      XmlNode node = xmlDocument.SelectSingleNode("settings/" + settingName);

      if (node == null)
      {
        // Creates the missing element and any intermediate elements when settingName contains '/'.
        node = createMissingNode("settings/" + settingName);
      }

      node.InnerText = value;
      // Saves the entire document immediately, so each call costs one full file write.
      xmlDocument.Save(SettingsFilePath);
    }

    /// <summary>
    /// We want a node but don't have it. We need to create it so we can save value.
    /// </summary>
    /// <param name="settingName">Path of the node, parts separated by '/'</param>
    /// <returns>The created node</returns>
    private XmlNode createMissingNode(string settingName)
    {
      string[] settingNameParts = settingName.Split('/');
      string xpath = "";
      // The root "settings" element must exist; the loaded file or the constructor's fallback
      // supplies it.
      XmlNode parentNode = xmlDocument.SelectSingleNode("settings");

      foreach (var part in settingNameParts)
      {
        xpath += part;
        // Trace for "settings/Volume": part "settings" is found and becomes parentNode, and xpath
        // becomes "settings/"; part "Volume" is not found, so "<Volume></Volume>" is appended
        // under the root, then selected and returned.
        if (xmlDocument.SelectSingleNode(xpath) == null)
        {
          // Replacing InnerXml reparses all of the parent's children, and part is inserted as raw
          // markup, so it must be a valid XML name.
          parentNode.InnerXml = parentNode.InnerXml + "<" + part + ">" + "</" + part + ">";
        }
        parentNode = xmlDocument.SelectSingleNode(xpath);
        xpath += '/';
      }
      return parentNode;
    }
  }
}
