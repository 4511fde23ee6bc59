/*
 * Paints the chrome of a field pack editor and its month calendar: non-client borders, push, spin,
 * drop-down and check buttons, calendar arrows, headers, day names and day cells. It also supplies
 * the colors and sizes those parts use. Each draw method first checks ThemeRenderer.IsAppThemed;
 * if it is set, the method maps its flags to an integer state for a theme part and returns.
 * Otherwise it falls back to ControlPaint, and when the owner is right-to-left it renders into a
 * temporary bitmap and mirrors it. Editor or Calendar must be assigned before drawing, since most
 * methods read them without a null check.
 */
using System;
using System.Drawing;
using System.Drawing.Text;
using System.Windows.Forms;
using System.Drawing.Drawing2D;
using Licensing;

namespace RenbeTra.SmartFieldPackEditor
{
    /// <summary>
    /// Base painter whose members are all virtual, so a subclass can replace any single piece of
    /// drawing; an instance keeps references to the editor and calendar it paints for.
    /// </summary>
    public class CustomDrawManager : ICloneable, IDisposable
    {
        /// <summary>
        /// Raised only through OnNonClientAreaMustBeResized and carries no data beyond the sender.
        /// </summary>
        public event EventHandler NonClientAreaMustBeResized;

        /// <summary>
        /// Does nothing when no handler is attached; otherwise passes this manager as sender
        /// together with EventArgs.Empty.
        /// </summary>
        protected void OnNonClientAreaMustBeResized()
        {
            if (NonClientAreaMustBeResized != null)
                NonClientAreaMustBeResized(this, EventArgs.Empty);
        }

        /// <summary>
        /// Protected so subclasses can reach the editor without going through the virtual property.
        /// </summary>
        protected FieldPackEditor _editor;

        public virtual FieldPackEditor Editor
        {
            get { return _editor; }
            // Also forces a 3D border on the editor, so the value must not be null;
            // DrawNonClientArea later tests for that Fixed3D border.
            set
            {
                _editor= value;
                _editor.BorderStyle= BorderStyle.Fixed3D;
            }
        }

        protected RenbeTra.SmartFieldPackEditor.DateTimePack.MonthCalendar _calendarControl= null;

        public virtual RenbeTra.SmartFieldPackEditor.DateTimePack.MonthCalendar Calendar
        {
            get { return _calendarControl; }
            // Forces a single-line border, so the value must not be null; the calendar branch of
            // DrawNonClientArea needs Fixed3D, so it is skipped while this FixedSingle stays in
            // place.
            set
            {
                _calendarControl= value;
                _calendarControl.BorderStyle= BorderStyle.FixedSingle;
            }
        }

        /// <summary>
        /// Control the border padding is measured from: the editor when one is set, otherwise the
        /// calendar, which may itself be null.
        /// </summary>
        protected Control OwnerControl
        {
            get
            {
                if (Editor != null)
                    return Editor;
                else
                    return Calendar;
            }
        }

        public CustomDrawManager()
        {
        }

        #region ICloneable Members

        /// <summary>
        /// Returns a fresh manager with no editor or calendar attached, so the copy needs one
        /// assigned before it can draw.
        /// </summary>
        public virtual object Clone()
        {
            return new CustomDrawManager();
        }

        #endregion

        #region IDisposable Members

        /// <summary>
        /// The base manager holds no resources of its own; subclasses can override this to release
        /// theirs.
        /// </summary>
        public virtual void Dispose()
        {
        }

        #endregion

        #region Draw methods

        /// <summary>
        /// Paints the border of control into rect and returns true when it drew something; false
        /// means none of its three cases applied and nothing was painted.
        /// </summary>
        public virtual bool DrawNonClientArea(Control control, Graphics graphics, Rectangle rect)
        {
            if (ThemeRenderer.IsAppThemed)
            {
                // The parent background goes down first, so transparent pixels of the theme part
                // show what lies behind the control.
                ThemeRenderer.DrawParentBackground(control, new PaintEventArgs(graphics, rect));
                ThemeRenderer theme= NotifyIds.Code6658;

                // Theme drawing needs a raw device context; between GetHdc and ReleaseHdc the
                // Graphics object must not be used for its own drawing.
                IntPtr hDC= graphics.GetHdc();
                // Below major version 6 the RequestCodes.Edit part is used with part state 1 and
                // state 1; newer versions keep NotifyIds.Code6658 and pick state 3 when the
                // control has focus or is an open DateTimePicker, otherwise state 1.
                if (Environment.OSVersion.Version.Major < 6)
                {
                    theme= RequestCodes.Edit;
                    theme.PartState= 1;
                    theme.DrawBackground(hDC, 1, rect, rect, AccessFlags.Option8);
                }
                else
                {
                    // as yields null for any other control type, which the test below treats as
                    // not dropped down.
                    DateTimePack.DateTimePicker picker= control as DateTimePack.DateTimePicker;
                    theme.DrawBackground(
                        hDC, (control.Focused || (picker != null && picker.IsDroppedDown)) ? 3 : 1,
                        rect, rect, AccessFlags.Option8);
                }
                graphics.ReleaseHdc(hDC);
                return true;
            }

            // Right-to-left editors with a 3D border get a raised border drawn by hand;
            // left-to-right ones fall through and may end with false.
            if (Editor != null && Editor.BorderStyle == BorderStyle.Fixed3D && Editor.IsRightToLeft)
            {
                // RightToLeft !!!
                Helpers.DrawRaisedBorder(graphics, rect);
                return true;
            }

            // Same handling for a calendar, checked only after the editor case.
            if ((Calendar != null) && (Calendar.BorderStyle == BorderStyle.Fixed3D))
            {
                if (Calendar.RightToLeft == RightToLeft.Yes)
                {
                    Helpers.DrawRaisedBorder(graphics, rect);
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Delegates to the editor, so Editor must be set.
        /// </summary>
        public virtual Color GetEditorBackColor()
        {
            return Editor.GetBackColor();
        }

        /// <summary>
        /// Enabled text is fixed black rather than a system color; disabled text uses the system
        /// gray.
        /// </summary>
        public virtual Color GetButtonTextColor(bool enabled)
        {
            if (enabled)
                return Color.Black;
            return SystemColors.GrayText;
        }

        /// <summary>
        /// Leaves rect untouched, so the base manager reserves no extra non-client space.
        /// </summary>
        public virtual void NcCalcSize(ref Rectangle rect)
        {
        }

        /// <summary>
        /// Themed state: pressed and hovered gives 3, pressed alone or hovered alone 2, idle and
        /// enabled 1, disabled 4. Classic rendering shows Flat only when pressed and hovered
        /// together.
        /// </summary>
        public virtual void DrawButton(Graphics graphics, Rectangle buttonRect, bool drawPressed, bool drawHoverEffect, bool enabled, bool clickable)
        {
            if (ThemeRenderer.IsAppThemed)
            {
                int state;
                if (drawPressed)
                {
                    if (drawHoverEffect)
                        state = 3;
                    else
                        state = 2;
                }
                else
                {
                    if (drawHoverEffect)
                        state = 2;
                    else if (enabled)
                        state = 1;
                    else
                        state = 4;
                }
                FaultCodes.PushButton.DrawBackground(graphics, state, buttonRect);
                return;
            }

            // Right-to-left applies if either owner asks for it: the button is drawn at the origin
            // of a bitmap the size of the button, flipped horizontally and copied to the button's
            // position, so the ControlPaint shading appears mirrored.
            if ((Editor != null && Editor.IsRightToLeft) || ((Calendar != null) && (Calendar.RightToLeft == RightToLeft.Yes)))
            {
                Bitmap bmp= new Bitmap(buttonRect.Width, buttonRect.Height);
                using (Graphics fakeGraphics= Graphics.FromImage(bmp))
                {
                    ControlPaint.DrawButton(fakeGraphics, new Rectangle(0, 0, buttonRect.Width, buttonRect.Height),
                        (drawPressed && drawHoverEffect) ? ButtonState.Flat :
                        enabled ? ButtonState.Normal : ButtonState.Inactive);
                }
                // The using block has already disposed the bitmap's Graphics, so all drawing into
                // it is complete before the flip.
                bmp.RotateFlip(RotateFlipType.RotateNoneFlipX);
                graphics.DrawImage(bmp, buttonRect.X, buttonRect.Y);
                // The bitmap is released once copied and is not kept between calls.
                bmp.Dispose();
                
            }
            else
            {
                ControlPaint.DrawButton(graphics, buttonRect,
                    (drawPressed && drawHoverEffect) ? ButtonState.Flat :
                    enabled ? ButtonState.Normal : ButtonState.Inactive);
            }
        }

        /// <summary>
        /// Draws two stacked spin buttons, each w wide, the system vertical scroll bar width, and
        /// h0 tall.
        /// </summary>
        public virtual void DrawUpDownButton(Graphics graphics, Rectangle buttonRect, UpDownButtonField.ButtonID pushedButton, UpDownButtonField.ButtonID overButton, bool enabled, bool clickable)
        {
            int w= SystemInformation.VerticalScrollBarWidth;
            // h0 is half the height, rounded, plus one pixel on odd heights: height 20 gives 10 +
            // 0 = 10; height 21 gives 10.5, which Math.Round takes to the even 10, plus 1 = 11. y1
            // is then the top of the lower half.
            int h0= (int)Math.Round((double)buttonRect.Height / 2)
                + buttonRect.Height % 2;
            int y1= buttonRect.Bottom - h0;

            // Each half gets its own state: 3 when that half is pushed, 2 when the mouse is over
            // it, 1 when enabled and clickable, otherwise 4.
            if (ThemeRenderer.IsAppThemed)
            {
                int state;
                if (pushedButton == UpDownButtonField.ButtonID.Down)
                    state = 3;
                else
                {
                    if (overButton == UpDownButtonField.ButtonID.Down)
                        state = 2;
                    else if (enabled)
                    {
                        if (clickable)
                            state = 1;
                        else
                            state = 4;
                    }
                    else
                        state = 4;
                }
                // The lower button runs from y1 to the bottom of buttonRect.
                FlagCodes.SpinDown.DrawBackground(graphics, state,
                    new Rectangle(buttonRect.Left, y1, w, h0));

                if (pushedButton == UpDownButtonField.ButtonID.Up)
                    state = 3;
                else
                {
                    if (overButton == UpDownButtonField.ButtonID.Up)
                        state = 2;
                    else if (enabled)
                    {
                        if (clickable)
                            state = 1;
                        else
                            state = 4;
                    }
                    else
                        state = 4;
                }
                // The upper button is placed at y 0 with the same width and height as the lower
                // one.
                FlagCodes.SpinUp.DrawBackground(graphics, state,
                    new Rectangle(buttonRect.Left, 0, w, h0));

                return;
            }

            // The classic path reads Editor directly, so unlike DrawButton it needs an editor and
            // does not consult the calendar's direction.
            if (Editor.IsRightToLeft)
            {
                Bitmap bmp= new Bitmap(buttonRect.Width, buttonRect.Height);
                using (Graphics fakeGraphics= Graphics.FromImage(bmp))
                {
                    ControlPaint.DrawScrollButton(fakeGraphics,
                        new Rectangle(0, buttonRect.Bottom - h0, w, h0),
                        ScrollButton.Down,
                        (pushedButton == UpDownButtonField.ButtonID.Down) ? ButtonState.Flat :
                        (enabled && clickable) ? ButtonState.Normal : ButtonState.Inactive);
                    ControlPaint.DrawScrollButton(fakeGraphics,
                        new Rectangle(0, 0, w, h0),
                        ScrollButton.Up,
                        (pushedButton == UpDownButtonField.ButtonID.Up) ? ButtonState.Flat :
                        (enabled && clickable) ? ButtonState.Normal : ButtonState.Inactive);
                }
                bmp.RotateFlip(RotateFlipType.RotateNoneFlipX);
                graphics.DrawImage(bmp, buttonRect.X, buttonRect.Y);
                bmp.Dispose();
            }
            else
            {
                // Classic state: Flat for the pushed half, Normal when enabled and clickable,
                // Inactive otherwise; hover is not shown.
                ControlPaint.DrawScrollButton(graphics,
                    new Rectangle(buttonRect.Left, buttonRect.Bottom - h0, w, h0),
                    ScrollButton.Down,
                    (pushedButton == UpDownButtonField.ButtonID.Down) ? ButtonState.Flat :
                    (enabled && clickable) ? ButtonState.Normal : ButtonState.Inactive);
                ControlPaint.DrawScrollButton(graphics,
                    new Rectangle(buttonRect.Left, 0, w, h0),
                    ScrollButton.Up,
                    (pushedButton == UpDownButtonField.ButtonID.Up) ? ButtonState.Flat :
                    (enabled && clickable) ? ButtonState.Normal : ButtonState.Inactive);
            }
        }

        /// <summary>
        /// Themed states run 1 to 4 unchecked and 5 to 8 checked, each checked value being the
        /// unchecked one plus 4. Pressed and hovered gives 3/7; pressed alone, hovered alone, or
        /// selected and enabled gives 2/6; plain enabled gives 1/5; a disabled editor gives 4/8.
        /// Enabled comes from Editor, not from a parameter.
        /// </summary>
        public virtual void DrawCheckbox(Graphics graphics, Rectangle buttonRect, bool drawPressed, bool drawHoverEffect, bool selected, bool isChecked)
        {
            if (ThemeRenderer.IsAppThemed)
            {
                int state;
                if (drawPressed)
                {
                    if (drawHoverEffect)
                    {
                        if (isChecked)
                            state = 7;
                        else
                            state = 3;
                    }
                    else
                    {
                        if (isChecked)
                            state = 6;
                        else
                            state = 2;
                    }
                }
                else
                {
                    if (drawHoverEffect)
                    {
                        if (isChecked)
                            state = 6;
                        else
                            state = 2;
                    }
                    else if (Editor.Enabled)
                    {
                        if (selected)
                        {
                            if (isChecked)
                                state = 6;
                            else
                                state = 2;
                        }
                        else
                        {
                            if (isChecked)
                                state = 5;
                            else
                                state = 1;
                        }
                    }
                    else
                    {
                        if (isChecked)
                            state = 8;
                        else
                            state = 4;
                    }
                }
                FaultCodes.CheckBox.DrawBackground(graphics, state, buttonRect);
                return;
            }

            // Classic flags: Checked follows isChecked, Pushed needs press and hover together, and
            // Inactive is set when the editor is disabled.
            ButtonState state2= ButtonState.Normal;
            if (isChecked)
                state2 |= ButtonState.Checked;
            if (drawPressed && drawHoverEffect)
                state2 |= ButtonState.Pushed;
            if (!Editor.Enabled)
                state2 |= ButtonState.Inactive;
            ControlPaint.DrawCheckBox(graphics, buttonRect, state2);
            // Selection is marked by a dotted line along the bottom edge rather than by a focus
            // rectangle.
            if (selected)
            {
                Pen pen= new Pen(SystemColors.ControlText);
                pen.DashStyle= DashStyle.Dot;
                graphics.DrawLine(pen, buttonRect.Left, buttonRect.Bottom,
                    buttonRect.Right, buttonRect.Bottom);
            }
        }

        /// <summary>
        /// Same state mapping as DrawButton, except that idle state 1 needs both enabled and
        /// clickable; classic rendering likewise shows Normal only when both hold.
        /// </summary>
        public virtual void DrawDropDownButton(Graphics graphics, Rectangle buttonRect, bool drawPressed, bool drawHoverEffect, bool enabled, bool clickable)
        {
            if (ThemeRenderer.IsAppThemed)
            {
                int state;
                if (drawPressed)
                {
                    if (drawHoverEffect)
                        state = 3;
                    else
                        state = 2;
                }
                else
                {
                    if (drawHoverEffect)
                        state = 2;
                    else if (enabled && clickable)
                        state = 1;
                    else
                        state = 4;
                }
                StatusCodes.ComboBox.DrawBackground(graphics, state, buttonRect);
                return;
            }

            // This right-to-left test reads only the editor, so Editor must be set here.
            if (Editor.IsRightToLeft)
            {
                Bitmap bmp= new Bitmap(buttonRect.Width, buttonRect.Height);
                using (Graphics fakeGraphics= Graphics.FromImage(bmp))
                {
                    ControlPaint.DrawComboButton(fakeGraphics, new Rectangle(0, 0, buttonRect.Width, buttonRect.Height),
                        (drawPressed && drawHoverEffect) ? ButtonState.Flat :
                        (enabled && clickable) ? ButtonState.Normal : ButtonState.Inactive);
                }
                bmp.RotateFlip(RotateFlipType.RotateNoneFlipX);
                graphics.DrawImage(bmp, buttonRect.X, buttonRect.Y);
                bmp.Dispose();
            }
            else
            {
                ControlPaint.DrawComboButton(graphics, buttonRect,
                    (drawPressed && drawHoverEffect) ? ButtonState.Flat :
                    (enabled && clickable) ? ButtonState.Normal : ButtonState.Inactive);
            }
        }

        /// <summary>
        /// The calendar color getters read the backing field directly; the footer shares the body
        /// BackColor, so both fill alike.
        /// </summary>
        public virtual Color GetCalendarBackColor()
        {
            return _calendarControl.BackColor;
        }

        public virtual Color GetCalendarHeaderBackColor()
        {
            return _calendarControl.TitleBackColor;
        }

        public virtual Color GetCalendarFooterBackColor()
        {
            return _calendarControl.BackColor;
        }

        /// <summary>
        /// A disabled calendar's title turns gray whatever TitleForeColor is set to.
        /// </summary>
        public virtual Color GetCalendarTitleForeColor()
        {
            if (_calendarControl.Enabled)
                return _calendarControl.TitleForeColor;
            return SystemColors.GrayText;
        }

        /// <summary>
        /// Theme states 13 to 16 follow the DrawButton scheme: 15 pressed and hovered, 14 pressed
        /// or hovered, 13 idle and enabled, 16 disabled. The left arrow uses 9 to 12 the same way.
        /// </summary>
        public virtual void DrawCalendarRightNavButton(Graphics graphics, Rectangle rect, bool drawPressed, bool drawHoverEffect)
        {
            if (ThemeRenderer.IsAppThemed)
            {
                int state;
                if (drawPressed)
                {
                    if (drawHoverEffect)
                        state = 15;
                    else
                        state = 14;
                }
                else
                {
                    if (drawHoverEffect)
                        state = 14;
                    else if (_calendarControl.Enabled)
                        state = 13;
                    else
                        state = 16;
                }
                LayoutCodes.ScrollBar.DrawBackground(graphics, state, rect);
                return;
            }

            // Classic rendering shows Pushed plus Flat only while pressed and hovered. In
            // right-to-left the arrow is drawn pointing right and then mirrored, so it ends up
            // pointing left.
            if (Calendar.RightToLeft == RightToLeft.Yes)
            {
                Bitmap bmp= new Bitmap(rect.Width, rect.Height);
                using (Graphics fakeGraphics= Graphics.FromImage(bmp))
                {
                    ControlPaint.DrawScrollButton(fakeGraphics, new Rectangle(0, 0, rect.Width, rect.Height),
                        ScrollButton.Right,
                        (drawPressed && drawHoverEffect) ?
                            (ButtonState.Pushed | ButtonState.Flat) :
                            _calendarControl.Enabled ? ButtonState.Normal : ButtonState.Inactive);
                }
                bmp.RotateFlip(RotateFlipType.RotateNoneFlipX);
                graphics.DrawImage(bmp, rect.X, rect.Y);
                bmp.Dispose();
            }
            else
            {
                ControlPaint.DrawScrollButton(graphics, rect,
                    ScrollButton.Right,
                    (drawPressed && drawHoverEffect) ?
                        (ButtonState.Pushed | ButtonState.Flat) :
                        _calendarControl.Enabled ? ButtonState.Normal : ButtonState.Inactive);
            }
        }

        public virtual void DrawCalendarLeftNavButton(Graphics graphics, Rectangle rect, bool drawPressed, bool drawHoverEffect)
        {
            if (ThemeRenderer.IsAppThemed)
            {
                int state;
                if (drawPressed)
                {
                    if (drawHoverEffect)
                        state = 11;
                    else
                        state = 10;
                }
                else
                {
                    if (drawHoverEffect)
                        state = 10;
                    else if (_calendarControl.Enabled)
                        state = 9;
                    else
                        state = 12;
                }
                LayoutCodes.ScrollBar.DrawBackground(graphics, state, rect);
                return;
            }

            // Mirrored like the right button: the left arrow drawn here points right after the
            // flip.
            if (Calendar.RightToLeft == RightToLeft.Yes)
            {
                Bitmap bmp= new Bitmap(rect.Width, rect.Height);
                using (Graphics fakeGraphics= Graphics.FromImage(bmp))
                {
                    ControlPaint.DrawScrollButton(fakeGraphics, new Rectangle(0, 0, rect.Width, rect.Height),
                        ScrollButton.Left,
                        (drawPressed && drawHoverEffect) ?
                            (ButtonState.Pushed | ButtonState.Flat) :
                            _calendarControl.Enabled ? ButtonState.Normal : ButtonState.Inactive);
                }
                bmp.RotateFlip(RotateFlipType.RotateNoneFlipX);
                graphics.DrawImage(bmp, rect.X, rect.Y);
                bmp.Dispose();
            }
            else
            {
                ControlPaint.DrawScrollButton(graphics, rect,
                    ScrollButton.Left,
                    (drawPressed && drawHoverEffect) ?
                        (ButtonState.Pushed | ButtonState.Flat) :
                        _calendarControl.Enabled ? ButtonState.Normal : ButtonState.Inactive);
            }
        }

        /// <summary>
        /// Header, footer and body fills take their color from the virtual getters, so overriding a
        /// getter changes the fill too; the brush is disposed in finally even if filling throws.
        /// </summary>
        public virtual void DrawCalendarHeaderBackground(Graphics graphics, Rectangle rect)
        {
            Brush brush= new SolidBrush(GetCalendarHeaderBackColor());
            try
            {
                graphics.FillRectangle(brush, rect);
            }
            finally
            {
                brush.Dispose();
            }
        }

        public virtual void DrawCalendarFooterBackground(Graphics graphics, Rectangle rect)
        {
            Brush brush= new SolidBrush(GetCalendarFooterBackColor());
            try
            {
                graphics.FillRectangle(brush, rect);
            }
            finally
            {
                brush.Dispose();
            }
        }

        public virtual void DrawCalendarControlBackground(Graphics graphics, Rectangle rect)
        {
            Brush brush= new SolidBrush(GetCalendarBackColor());
            try
            {
                graphics.FillRectangle(brush, rect);
            }
            finally
            {
                brush.Dispose();
            }
        }

        /// <summary>
        /// Only a one-pixel separator is drawn below the day names, in their text color; Right - 1
        /// keeps the line inside the internal rectangle because both end points are painted.
        /// </summary>
        public virtual void DrawCalendarDayNamesBackground(Graphics graphics, Rectangle dayNamesRect, Rectangle dayNamesInternalRect)
        {
            int y= dayNamesRect.Bottom;
            Pen pen= new Pen(Calendar.DayNamesForeColor);
            try
            {
                graphics.DrawLine(pen, dayNamesInternalRect.Left, y,
                    dayNamesInternalRect.Right - 1, y);
            }
            finally
            {
                pen.Dispose();
            }
        }

        /// <summary>
        /// Centered single-line text; right-to-left calendars add the RightToLeft and Right flags,
        /// while left-to-right passes 0 and adds none.
        /// </summary>
        public virtual void DrawCalendarDayName(Graphics graphics, string dayName, Rectangle dayNameRect)
        {
            Win32Calls.DrawText(graphics, dayName, ref dayNameRect, Calendar.Font,
                Calendar.DayNamesForeColor, TextFormatFlags.VerticalCenter | TextFormatFlags.HorizontalCenter | TextFormatFlags.SingleLine
                | ((Calendar.RightToLeft == RightToLeft.Yes) ? (TextFormatFlags.RightToLeft | TextFormatFlags.Right) : 0));
        }

        /// <summary>
        /// Paints one day cell in order: background, number, then today's outline on top.
        /// </summary>
        public virtual void DrawCalendarDayNumber(Graphics graphics, Rectangle rect, DateTime dateToDraw, bool mouseOver, bool selected, bool isToday)
        {
            DateTime preselected;
            // With no selected date, today decides which month counts as current.
            preselected= (Calendar.Date == null) ? DateTime.Today : Calendar.Date.Value;

            // Only the month number is compared: a day is trailing when its month differs from the
            // reference date's month.
            bool isTrailing= dateToDraw.Month != preselected.Month;
            // Dates outside MinDate..MaxDate, with both bounds inclusive, are painted as out of
            // range.
            bool isEnabled= dateToDraw <= Calendar.MaxDate && dateToDraw >= Calendar.MinDate;

            double H, S, L;
            Color slightlyLighterBackColor;
            RGBtoHSL(Calendar.SelectedDateBackColor, out H, out S, out L);
            // The hover fill moves the selection color two thirds of the way to white in
            // lightness, keeping hue and saturation: L 0.4 becomes 0.4 + 2 * 0.6 / 3 = 0.8.
            slightlyLighterBackColor= HSLtoRGB(H, S, L + 2 * (1 - L)/ 3);

            Color outOfRangeForeColor;
            RGBtoHSL(Calendar.TrailingForeColor, out H, out S, out L);
            // Out-of-range text moves halfway to white: L 0.4 becomes 0.4 + 0.6 / 2 = 0.7.
            outOfRangeForeColor= HSLtoRGB(H, S, L + (1 - L)/ 2);

            // Priority is out of range first, then hover or selection, then current month, then
            // trailing.
            Color foreColor;
            if (!isEnabled)
                foreColor= outOfRangeForeColor;
            else if (mouseOver || selected)
                foreColor= Calendar.SelectedDateForeColor;
            else if (!isTrailing)
                foreColor= Calendar.ForeColor;
            else
                foreColor= Calendar.TrailingForeColor;

            // Selected cells are filled even when out of range, while the lighter hover fill
            // applies only to enabled days.
            if (selected)
            {
                Brush brush= new SolidBrush(Calendar.SelectedDateBackColor);
                try
                {
                    graphics.FillRectangle(brush, rect);
                }
                finally
                {
                    brush.Dispose();
                }
            }
            else if (mouseOver && isEnabled)
                graphics.FillRectangle(new SolidBrush(slightlyLighterBackColor), rect);


            Win32Calls.DrawText(graphics, dateToDraw.Day.ToString(), ref rect, Calendar.Font,
                foreColor, TextFormatFlags.VerticalCenter | TextFormatFlags.HorizontalCenter | TextFormatFlags.SingleLine
                |((Calendar.RightToLeft == RightToLeft.Yes) ? (TextFormatFlags.RightToLeft | TextFormatFlags.Right) : 0));

            // DrawRectangle covers Width + 1 by Height + 1 pixels, so shrinking by one keeps
            // today's outline inside the cell.
            if (isToday)
            {
                Rectangle internalRect= rect;
                internalRect.Width-= 1;
                internalRect.Height-= 1;
                Pen pen= new Pen(Calendar.TodayRectColor);
                try
                {
                    graphics.DrawRectangle(pen, internalRect);
                }
                finally
                {
                    pen.Dispose();
                }
            }
        }

        /// <summary>
        /// The focus rectangle is drawn only for days within MinDate..MaxDate inclusive.
        /// </summary>
        public virtual void DrawCalendarFocusOnClickedDayNumber(Graphics graphics, System.Drawing.Rectangle rect, DateTime dateToDraw)
        {
            if (dateToDraw <= Calendar.MaxDate && dateToDraw >= Calendar.MinDate)
                ControlPaint.DrawFocusRectangle(graphics, rect);
            return;
        }

        public virtual void DrawCalendarButton(Graphics graphics, Rectangle rect, string label, bool isPushed, bool mouseOver)
        {
            // The button counts as enabled only when both the calendar and its today function are,
            // but the label color depends on Calendar.Enabled alone.
            DrawButton(graphics, rect, isPushed, mouseOver, Calendar.Enabled && Calendar.IsTodayEnabled, true);
            // A pressed and hovered label shifts one pixel down and one sideways, right for
            // left-to-right and left for right-to-left, so the text seems to sink with the button.
            if (isPushed && mouseOver)
                rect.Offset((Calendar.RightToLeft == RightToLeft.Yes) ? -1 : 1, 1);
            Win32Calls.DrawText(graphics, label, ref rect, Calendar.Font, GetButtonTextColor(Calendar.Enabled),
                TextFormatFlags.VerticalCenter | TextFormatFlags.HorizontalCenter | TextFormatFlags.SingleLine
                | ((Calendar.RightToLeft == RightToLeft.Yes) ? (TextFormatFlags.RightToLeft | TextFormatFlags.Right) : 0));
        }

        /// <summary>
        /// Returns a new Font on each call; the caller owns it and must dispose it, as
        /// GetCalendarHeaderHeight does.
        /// </summary>
        public virtual System.Drawing.Font GetCalendarHeaderFont()
        {
            return new System.Drawing.Font(Calendar.Font, FontStyle.Bold);
        }

        /// <summary>
        /// The header is twice the bold font height but never shorter than a horizontal scroll bar
        /// plus 2: bold height 15 gives 30 unless the scroll bar height plus 2 is larger.
        /// </summary>
        public virtual int GetCalendarHeaderHeight()
        {
            using (System.Drawing.Font boldFont= GetCalendarHeaderFont())
                return Math.Max(boldFont.Height * 2, SystemInformation.HorizontalScrollBarHeight + 2);
        }

        /// <summary>
        /// The base manager supplies no region and returns null.
        /// </summary>
        public virtual System.Drawing.Region GetRegion()
        {
            return null;
        }

        /// <summary>
        /// Splits the gap between outer and client width evenly: width 100 with client width 96
        /// gives Padding 2 on every side. Height is not consulted, and an editor or calendar must
        /// be set.
        /// </summary>
        public virtual System.Windows.Forms.Padding ControlBorderSize
        {
            get { return new Padding((OwnerControl.Width - OwnerControl.ClientSize.Width) / 2); }
        }

        /// <summary>
        /// HSL-to-RGB conversion with H, S and L in 0..1; zero saturation yields a gray with every
        /// channel equal to L.
        /// </summary>
        protected static Color HSLtoRGB(double H, double S, double L)
        {
            double m2, m1, R, G, B;
            if (S == 0)
                R= G= B= L;
            else
            {
                // m2 is the upper channel bound and m1 the lower: with L 0.8 and S 1, m2 = 0.8 + 1
                // - 0.8 = 1 and m1 = 1.6 - 1 = 0.6.
                if (L <= 0.5)
                    m2= L * (1 + S);
                else
                    m2= L + S - L * S;
                m1= 2 * L - m2;
                // Red samples a third of a turn ahead of the hue and blue a third behind; HueToRGB
                // wraps positions that fall outside 0..1.
                R= HueToRGB(m1, m2, H + 1.0/ 3);
                G= HueToRGB(m1, m2, H);
                B= HueToRGB(m1, m2, H - 1.0/ 3);
            }
            // Channels are scaled and rounded to 0..255, which stays in range while L and S are
            // within 0..1.
            return Color.FromArgb((int)Math.Round(R * 255), (int)Math.Round(G * 255), (int)Math.Round(B * 255));
        }

        /// <summary>
        /// Inverse conversion: alpha is ignored and all three outputs lie in 0..1.
        /// </summary>
        protected static void RGBtoHSL(Color rgb, out double H, out double S, out double L)
        {
            double R= rgb.R / 255.0;
            double G= rgb.G / 255.0;
            double B= rgb.B / 255.0;
            double var_Max= Math.Max(R, Math.Max(G, B));
            double var_Min= Math.Min(R, Math.Min(G, B));
            L= (var_Max + var_Min) / 2;
            // Equal channels mean a gray, whose hue and saturation are both zero.
            if (var_Max == var_Min)
            {
                S= H= 0;
                return;
            }
            double D= var_Max - var_Min;
            // Saturation divides the spread by the sum, or by its complement to 2, depending on
            // lightness: pure red (1, 0, 0) has L 0.5, so S = 1 / (2 - 1) = 1.
            if (L < 0.5)
                S= D / (var_Max + var_Min);
            else
                S= D / (2 - var_Max - var_Min);
            // The hue sector depends on which channel is largest and gives a value before the
            // division by 6: pure red gives 0, pure blue 4 + 0 = 4, which becomes 0.667 after the
            // division.
            if (R == var_Max)
                H= (G - B) / D;
            else
            {
                if (G == var_Max)
                    H= 2 + (B - R) / D;
                else
                    H= 4 + (R - G) / D;
            }
            H/= 6;
            // Negative hues come from the red sector: magenta (1, 0, 1) gives (0 - 1) / 1 = -1,
            // then -0.167 after the division, which wraps to 0.833.
            if (H < 0) H+= 1;
        }

        /// <summary>
        /// Evaluates one channel's piecewise-linear ramp at h: rising from m1 to m2 over the first
        /// sixth, flat at m2 until one half, falling back to m1 by two thirds, then m1 for the
        /// rest.
        /// </summary>
        protected static double HueToRGB(double m1, double m2, double h)
        {
            // A single wrap is enough because HSLtoRGB shifts an H in 0..1 by at most one third,
            // so h stays within -1/3..4/3.
            if (h < 0) h+= 1;
            if (h > 1) h-= 1;
            if (6 * h < 1)
                return m1 + (m2 - m1) * h * 6;
            if (2 * h < 1)
                return m2;
            if (3 * h < 2)
                return m1 + (m2 - m1) * (2.0/ 3 - h) * 6;
            return m1;
        }

        #endregion
    }
}
