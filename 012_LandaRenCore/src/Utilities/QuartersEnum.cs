/*
 * Numbers the calendar quarters 1 to 4, so the default value 0 names no quarter.
 */
using System.Data.Common;
using Microsoft.Practices.EnterpriseLibrary.Data;
using LandaRen.Core;
using LandaRen.Core.Alarms;
using LandaRen.Core.Exceptions;
using LandaRen.Core.Fax;

namespace LandaRen.Core.Utilities
{
  public enum QuartersEnum : int
  {
    First = 1,
    Second = 2,
    Third = 3,
    Fourth = 4,
  }
}
