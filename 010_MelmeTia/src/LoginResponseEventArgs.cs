/*
 * Event data that carries a login response from whoever raised the event to its handler.
 */
using System;
using LandaRen.TraceVoice.Lib.ServiceObjects;

namespace MelmeTia
{
    public class LoginResponseEventArgs : EventArgs
    {
        public LoginResponse CurrentLoginResponse;
        
        public LoginResponseEventArgs (LoginResponse loginResponse)
        {
            this.CurrentLoginResponse       = loginResponse;
        }
    }
}
