/*
 * Carries one value, fixed at construction and exposed read-only, to handlers of a value-changed
 * event.
 */
using System;
using System.Reflection.Emit;

namespace RenbeTra.SmartFieldPackEditor
{
    public class ValueChangedEventArgs : EventArgs
    {
        object _value;

        public ValueChangedEventArgs(object value)
        {
            _value = value;
        }

        public object Value
        {
            get { return _value; }
        }
    }
}
