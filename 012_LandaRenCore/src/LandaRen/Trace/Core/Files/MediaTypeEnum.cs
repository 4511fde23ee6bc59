namespace LandaRen.Trace.Core.Files
{
    /// <summary>
    /// Valid filetypes of the LandaRenFile entity
    /// </summary>
    public enum MediaTypeEnum  
    {      
      /// <summary>
      /// Zero is reserved for no type; the rest count up from one in listed order.
      /// </summary>
      Null = 0,
      Pdf,
      Jpeg,
      Tiff,
      Text,
      Wma ,
      Png ,
      Gif ,
      Mp3 ,
      Wav
    }
}
