/*
 * Carries a proposed new value to ValueChanging handlers. A handler can replace the value through
 * NewValue or veto it by setting Cancel, which starts out false.
 */
using System;

namespace RenbeTra.SmartFieldPackEditor
{
    /// <summary>
    /// Event arguments raised by the ValueChanging event
    /// </summary>
    public class ValueChangingEventArgs : EventArgs
    {
        private object _newValue;
        private bool _cancel;

        public ValueChangingEventArgs(object newValue)
        {
            _cancel = false;
            _newValue = newValue;
        }

        /// <summary>
        /// The setter lets a handler substitute a different value.
        /// </summary>
        public object NewValue
        {
            get
            {
                return _newValue;
            }
            set
            {
                _newValue = value;
            }
        }

        public bool Cancel
        {
            get
            {
                return _cancel;
            }
            set
            {
                _cancel = value;
            }
        }
    }
}
