/*
 * Kinds of custom field, each pinned to an explicit number starting with Text at 0.
 */
using System;

namespace LandaRen.Core.CustomFields
{
    public enum FieldTypeEnum
    {
        Text = 0,
        Date = 1,
        Boolean = 2,
        Dropdown = 3,
        Number = 4,
        DateTime = 5
    }
}
