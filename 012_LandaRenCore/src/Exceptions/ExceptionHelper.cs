using System;
using System.Text;

namespace LandaRen.Core.Exceptions
{
    /// <summary>
    /// Text of an exception and of every inner exception, for the logs.
    /// </summary>
    public static class ExceptionHelper
    {
        public static string ExceptionAsText(this Exception exception)
        {
            var text = new StringBuilder();
            for (var e = exception; e != null; e = e.InnerException)
            {
                if (text.Length > 0)
                    text.AppendLine("Inner exception:");
                text.AppendLine(e.GetType().FullName + ": " + e.Message);
                if (e.StackTrace != null)
                    text.AppendLine(e.StackTrace);
            }
            return text.ToString();
        }
    }
}
