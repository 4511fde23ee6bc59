using System.Data.Common;
using Microsoft.Practices.EnterpriseLibrary.Data;
using LandaRen.Core;
using LandaRen.Core.Alarms;
using LandaRen.Core.Exceptions;
using LandaRen.Core.Files;
using LandaRen.Core.Notes;
using LandaRen.Core.Invoices;
using LandaRen.Core.FileTypes;
using LandaRen.Core.Fax.FaxDefinitions;
using LandaRen.Core.Fax;
using LandaRen.Core.Medias;

namespace LandaRen.Core.Utilities
{
  /// <summary>
  /// Numbered one to four so a value equals the quarter number.
  /// </summary>
  public enum QuartersEnum : int
  {
    First = 1,
    Second = 2,
    Third = 3,
    Fourth = 4,
  }
}
