/*
 * Declares the Licensing enumerations and callback signatures, plus the contracts that a drop-down
 * control and an enumerated field must meet for the field editor. Nothing here holds state or runs
 * logic. The enums name fixed integer values, and the two delegates fix callback shapes. Several
 * enums are bit sets meant to be combined with bitwise OR, while the others are plain value lists.
 */
using System;
using Licensing;
using System.Windows.Forms;

namespace Licensing
{
    enum ScanMode
    {
        Disabled = 0,
        Enabled = 1,
        Automatic = 2
    }

    /// <summary>
    /// Each member's value equals the number in its name, and the range has gaps (3809 to 3814 and
    /// 3820 have no member). Casting such an int gives an unnamed value for which Enum.IsDefined
    /// returns false.
    /// </summary>
    enum StatusCode
    {
        Code3801 = 3801,
        Code3802 = 3802,
        Code3803 = 3803,
        Code3804 = 3804,
        Code3805 = 3805,
        Code3806 = 3806,
        Code3807 = 3807,
        Code3808 = 3808,
        Code3815 = 3815,
        Code3816 = 3816,
        Code3817 = 3817,
        Code3818 = 3818,
        Code3819 = 3819,
        Code3821 = 3821,
        Code3822 = 3822,
        Code3823 = 3823,
        Code3824 = 3824
    }

    enum ConnectionState
    {
        Idle = 0,
        Active = 1,
        Closed = 2
    }

    delegate void WaitCompletedHandler(IntPtr lpParameter, int TimerOrWaitFired);
    delegate void ValueChangedHandler(object sender, FaultEventArgs e);

    internal interface IMessageHook
    {
        bool OnMessageHooked(Control control, UInt32 message, IntPtr wParam, IntPtr lParam);
    }

    /// <summary>
    /// Because of [Flags], members combine with OR and ToString lists the set names. AllOptions is
    /// 127, which has all seven bits from 1 through 64 set.
    /// </summary>
    [Flags]
    enum HookOptions
    {
        None = 0,
        Option1 = 1,
        Option2 = 2,
        Option4 = 4,
        Option8 = 8,
        Option16 = 16,
        Option32 = 32,
        Option64 = 64,
        AllOptions = 127
    }

    enum RenderMode
    {
        Default = 0,
        Fast = 1,
        Balanced = 2,
        Quality = 3
    }

    enum EventCode
    {
        Started = 3601,
        Stopped = 3602,
        Failed = 3603
    }

    enum ToggleState
    {
        Off = 0,
        On = 1
    }

    enum NotifyCode
    {
        Notify2403 = 2403,
        Notify2411 = 2411,
        Notify2412 = 2412,
        Notify2414 = 2414,
        Notify2415 = 2415,
        Notify2416 = 2416,
        Notify2417 = 2417
    }

    enum DrawPhase
    {
        Begin = 0,
        Middle = 1,
        End = 2
    }

    enum LoadPhase
    {
        Pending = 0,
        Loading = 1,
        Complete = 2
    }

    /// <summary>
    /// Each member is a single bit from 2^0 to 2^30, so a combination such as Bit0 | Bit3 gives 9
    /// without colliding with any single member.
    /// </summary>
    enum ViewFlags
    {
        None = 0,
        Bit0 = 1,
        Bit1 = 2,
        Bit2 = 4,
        Bit3 = 8,
        Bit4 = 16,
        Bit5 = 32,
        Bit6 = 64,
        Bit7 = 128,
        Bit8 = 256,
        Bit9 = 512,
        Bit10 = 1024,
        Bit11 = 2048,
        Bit12 = 4096,
        Bit13 = 8192,
        Bit14 = 16384,
        Bit15 = 32768,
        Bit16 = 65536,
        Bit17 = 131072,
        Bit18 = 262144,
        Bit19 = 524288,
        Bit20 = 1048576,
        Bit21 = 2097152,
        Bit22 = 4194304,
        Bit23 = 8388608,
        Bit24 = 16777216,
        Bit25 = 33554432,
        Bit26 = 67108864,
        Bit27 = 134217728,
        Bit28 = 268435456,
        Bit29 = 536870912,
        Bit30 = 1073741824
    }

    enum CommandCode
    {
        Command3001 = 3001,
        Command3002 = 3002,
        Command3003 = 3003,
        Command3004 = 3004,
        Command3005 = 3005,
        Command3006 = 3006,
        Command3007 = 3007,
        Command3008 = 3008
    }

    /// <summary>
    /// None, Default, Reserved and Unset all equal 0, so they compare equal and ToString on zero
    /// may return any of those names. The other members are distinct single bits listed out of
    /// numeric order.
    /// </summary>
    enum ImageFlags
    {
        Option8 = 8,
        None = 0,
        Option32768 = 32768,
        Option64 = 64,
        Option512 = 512,
        Default = 0,
        Option1048576 = 1048576,
        Option1 = 1,
        Option4096 = 4096,
        Reserved = 0,
        Option536870912 = 536870912,
        Option65536 = 65536,
        Option256 = 256,
        Option524288 = 524288,
        Option268435456 = 268435456,
        Option2048 = 2048,
        Option16384 = 16384,
        Option2097152 = 2097152,
        Option2 = 2,
        Option131072 = 131072,
        Option32 = 32,
        Option8192 = 8192,
        Unset = 0,
        Option4 = 4,
        Option16 = 16,
        Option262144 = 262144
    }

    enum ReadMode
    {
        Primary = 0,
        Secondary = 1
    }

    /// <summary>
    /// There is no zero member, so default(AccessFlags) is a 0 with no name.
    /// </summary>
    enum AccessFlags
    {
        Option2 = 2,
        Option4 = 4,
        Option8 = 8,
        Option32 = 32,
        Option64 = 64
    }
}

namespace RenbeTra.SmartFieldPackEditor
{
    /// <summary>
    /// Interface to a control displayed under the editor field
    /// </summary>
    public interface IDropDownContent
    {
        object Value { get; set; }
        int GetSelectedIndex();
        /// <summary>
        /// These two properties are setter-only: the owner hands the container and the editor to
        /// the content, and the interface gives no way to read them back.
        /// </summary>
        DropDownContainer DropDownContainer { set; }
        FieldPackEditor Editor { set; }
    }

    /// <summary>
    /// Value of an enumerated field
    /// </summary>
    public interface IEnumeratedField
    {
        string[] GetValues();
        void SetEnumeratedValue(string value);
    }
}
