/*
 * Holds a fixed pair of PackField values, checked when built so that the first is not private and
 * the second is private.
 */
namespace Licensing {
    using System;
    
    
    internal class ValuePair {
        
        private readonly PackField m_first;
        
        private readonly PackField m_second;
        
        internal ValuePair(PackField first, PackField second) {
            // A field on the wrong side throws ArgumentException before either member is assigned,
            // so no half-built pair exists; the message and parameter name come from StringTable.
            if (first.IsPrivate) {
                throw new System.ArgumentException(StringTable.ReadString(10035), StringTable.ReadString(10078));
            }
            if (!second.IsPrivate) {
                throw new System.ArgumentException(StringTable.ReadString(10109), StringTable.ReadString(10154));
            }
            this.m_first = first;
            this.m_second = second;
        }
        
        internal PackField First {
            get {
                return this.m_first;
            }
        }
        
        internal PackField Second {
            get {
                return this.m_second;
            }
        }
    }
}
