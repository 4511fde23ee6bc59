namespace LandaRen.Core {
  /// <summary>
  /// Values are grouped by hundreds, one block per prefix (Ac 1xx, Mc 2xx, Fc 3xx, Sc 4xx); a new
  /// member goes at the end of its own block.
  /// </summary>
  public enum StatusEnum : int
    {
        /// <summary>
        /// Zero means no status set, which is also the default of an unassigned field of this type.
        /// </summary>
        None = 0,

        AcNew =                  101,
        AcResNew =               102,
        AcAborted =              103,
        AcReady =                104,     //transcriptionist assigned
        AcVm =                   105,     //voicemail account
        AcVmtn =                 106,     //voicemail tran needed
        AcNoCall =               107,     //no transmission call
        
        McNew =                  201,
        McFinish =               202,
        McAborted =              203,
        McConnected =            204,
        McRecording =            205,

        FcNoDtmf =               301,     //No DTMF extracted
        FcArchive =              302,     //No resource to fax
        FcReference =            303,     //No physicians found
        FcFailed =               304,
        FcDone =                 305,
        FcPcf01 =                306,
        FcPcf02 =                307,
        FcNew =                  308,
        FcResend =               309,
        FcReady =                310,
        FcDoneIncomplete =       311,
        FcConvertedIncomplete =  312,
        FcRecvConvertedIncomplete =  313,
        FcRecvConvertedWErr =    314,
        FcConvertedWErr =        315,
        FcSending =              316,      //In Process of Sending
        FcAborted =              317,      //Manually aborted
        FcDead =                 318,      //No longer retrying

        /// <summary>
        /// Numbered after FcDead so the existing Fc codes keep their values; moving it would
        /// renumber nothing else, but renumbering others would.
        /// </summary>
        FcBuild =                319,       // Fax is going to be build

        ScNew =                  401,
        ScAborted =              402,
        ScReady =                403

        
    }
}
