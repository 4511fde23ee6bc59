using System;

namespace RenbeTra.SmartFieldPackEditor
{
    /// <summary>
    /// Event arguments raised by the DropDown... events
    /// </summary>
    public class DropDownEventArgs : EventArgs
    {
        /// <summary>
        /// The container is stored as given and exposed read-only to handlers.
        /// </summary>
        public DropDownEventArgs(DropDownContainer container)
        {
            _container = container;
        }

        private DropDownContainer _container;
        public DropDownContainer DropDownContainer
        {
            get { return _container; }
        }
    }
}
