using System;
using System.Linq;
using System.Diagnostics;

namespace LandaRen.Core.Utilities
{
    public class Processes
    {
        /// <summary>
        /// Matches on a case-sensitive substring of the process name, which has no ".exe". "note"
        /// matches "notepad", but "Notepad" does not.
        /// </summary>
        public static bool IsProcessOpen(string name)
        {
            //here we're going to get a list of all running processes on the computer
            foreach (Process clsProcess in Process.GetProcesses())
            {
                if (clsProcess.ProcessName.Contains(name))
                {
                    //if the process is found to be running then we return a true 
                    return true;
                }
            }
            //otherwise we return a false
            return false;
        }
    }
}
