/*
 * Two event delegate types: one passes the changed BusinessType, the other the changed member as
 * an Enum.
 */
using System;

namespace LandaRen.Core.Data
{
    public delegate void ChangeEventHandler(BusinessType sender, EventArgs e);
    public delegate void FlagAfterMemberChangedEventHandler(Enum memberChanged, EventArgs e);
}
