' Types the client names in the SkateLib namespace that no file of the library holds.
Namespace Global.SkateLib

    ''' <summary>
    ''' Error identities of the client; cSettings.ConfigError is 0 when the config file opened and
    ''' read without error.
    ''' </summary>
    Public Enum eGaltaTecExceptionID
        GALTATEC_CONFIG_NONE = 0
    End Enum

    Public Class cConstants

        ''' <summary>
        ''' The kind of TWAIN device to resolve (frmMain.ResolveTWAINDevice, frmScanners.Initialize);
        ''' the values are basMain's TWAIN_SCANNER and TWAIN_CAMERA.
        ''' </summary>
        Public Enum TwainDeviceTypes
            DeviceTypeScanner = 0
            DeviceTypeCamera = 1
        End Enum

    End Class

End Namespace
