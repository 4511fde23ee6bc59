/*
 * Hosts the field-pack date/time picker as a DataGridView editing control. The grid assigns
 * EditingControlDataGridView and the row index, then calls ApplyCellStyleToEditingControl and
 * PrepareEditingControlForEdit before the user edits. Value changes, and key-ups during a field
 * edit, set the changed flag and report the cell dirty to the grid. Return, Tab and validation
 * commit pending field text, and closing the drop-down ends the grid edit, refreshes a bound
 * BindingSource and puts the current cell back.
 */
namespace RenbeTra.SmartFieldPackEditor.DateTimePack
{
  #region File info
  //
  //	File:				RenbeTra.SmartFieldPackEditor.DateTimePack.DataGridViewDateTimePicker.cs
  //
  //	Description:		A DateTimePicker control that can be used inside a DataGridView
  //
  #endregion

  #region Imports

  using System;
  using System.Drawing;
  using System.ComponentModel;
  using System.Windows.Forms;
  using System.Windows.Forms.Design;

  #endregion

  #region DataGridViewDateTimePicker class
  [System.ComponentModel.ToolboxItem(false), System.ComponentModel.LicenseProvider(typeof(Licensing.EditorLicenseProvider))]
  public class DataGridViewDateTimePicker : DateTimePicker, IDataGridViewEditingControl
  {
    #region Fields

    private int rowIndex = 0;
    private DataGridView dataGridView = null;
    private bool valueChanged = false;

    #endregion

    #region Constructor
    public DataGridViewDateTimePicker()
    {
    }
    #endregion

    #region IDataGridViewEditingControl members

    public object EditingControlFormattedValue
    {
      get
      {
        // Both null and DBNull count as no value; in that case the getter returns the NullString
        // taken from the cell style instead of the displayed Text.
        if (Value != null && Value != System.DBNull.Value)
          return Text;
        return NullString;
      }
      set
      {
        // Only strings are handled, and other values are silently ignored. An empty string clears
        // Value to null; any other string goes through DateTime.Parse, which throws if the text is
        // not a valid date.
        if (value is String)
        {
          if ((value as String).Length == 0)
            Value = null;
          else
            Value = DateTime.Parse((String)value);
        }
      }
    }

    public object GetEditingControlFormattedValue(DataGridViewDataErrorContexts context)
    {
      return EditingControlFormattedValue;
    }

    public virtual void ApplyCellStyleToEditingControl(DataGridViewCellStyle dataGridViewCellStyle)
    {
      // Format must be Custom, otherwise the cell style's format string placed in CustomFormat
      // would have no effect.
      Format           = DateTimePickerFormat.Custom;
      CustomFormat     = dataGridViewCellStyle.Format;
      BackColor        = dataGridViewCellStyle.BackColor;
      ForeColor        = dataGridViewCellStyle.ForeColor;
      Font             = dataGridViewCellStyle.Font;
      // The cell style's FormatProvider must be a CultureInfo or null, otherwise this cast throws.
      CultureInfo      = (System.Globalization.CultureInfo)dataGridViewCellStyle.FormatProvider;
      // The "as" cast yields null when the cell's NullValue is not a string.
      NullString       = dataGridViewCellStyle.NullValue as String;
      CalendarForeColor    = dataGridViewCellStyle.ForeColor;
      CalendarMonthBackground = dataGridViewCellStyle.BackColor;
    }

    public int EditingControlRowIndex
    {
      get { return rowIndex; }
      set { rowIndex = value; }
    }

    public virtual bool EditingControlWantsInputKey(Keys key, bool dataGridViewWantsInputKey)
    {
      // Modifier bits are masked off, so Shift+Tab is also handed to the grid. All other keys stay
      // with the control, whatever dataGridViewWantsInputKey says.
      switch (key & Keys.KeyCode)
      {
        case Keys.Tab:
        case Keys.Return:
        case Keys.Escape:
        case Keys.F2:
          return false;
      }
      return true;
    }

    public virtual void PrepareEditingControlForEdit(bool selectAll)
    {
      // The selectAll argument is ignored; editing always starts on the first editable field.
      BorderStyle = BorderStyle.None;
      FixedWidth = false;
      JumpToNextFieldOnEdition = true;
      SelectFirstEditableField();
    }

    public bool RepositionEditingControlOnValueChange
    {
      get { return false; }
    }

    public DataGridView EditingControlDataGridView
    {
      get { return dataGridView; }
      set { dataGridView = value; }
    }

    public bool EditingControlValueChanged
    {
      get { return valueChanged; }
      set { valueChanged = value; }
    }

    public Cursor EditingPanelCursor
    {
      get { return Cursor; }
    }

    /// <summary>
    /// Outside a grid this only raises the base event. Inside one, the flag is set before
    /// NotifyCurrentCellDirty so the grid sees the change.
    /// </summary>
    protected override void OnValueChanged(FieldPack fieldPack, System.EventArgs eventargs)
    {
      if (EditingControlDataGridView != null)
      {
        EditingControlValueChanged = true;
        EditingControlDataGridView.NotifyCurrentCellDirty(true);
      }
      base.OnValueChanged(fieldPack, eventargs);
    }

    protected override void OnKeyUp(KeyEventArgs e)
    {
      if (EditingControlDataGridView != null)
      {
        // The cell is marked dirty while a field is still being typed, before the text reaches
        // Value.
        if (SelectedField != null)
          if (SelectedField.EditionInProgress)
          {
            EditingControlValueChanged = true;
            EditingControlDataGridView.NotifyCurrentCellDirty(true);
          }
      }
      base.OnKeyUp(e);
    }

    /// <summary>
    /// Pending field text is committed before base processing, so the grid reads the final value
    /// when Return or Tab ends the edit or moves the cell.
    /// </summary>
    protected override bool ProcessDialogKey(System.Windows.Forms.Keys keyData)
    {
      switch (keyData & System.Windows.Forms.Keys.KeyCode)
      {
        case System.Windows.Forms.Keys.Return:
        case System.Windows.Forms.Keys.Tab:
          CommitChanges();
          break;
      }
      return base.ProcessDialogKey(keyData);
    }

    protected override void OnValidating(System.ComponentModel.CancelEventArgs e)
    {
      CommitChanges();
      base.OnValidating(e);
    }

    protected override void OnCloseUp(DropDownEventArgs eventargs)
    {
      // This assumes the control is hosted and the grid has a current cell; both dataGridView and
      // CurrentCell are used without a null check.
      bool b                  = dataGridView.EndEdit();
      // The row and column are captured first because ResetBindings refreshes the grid and may
      // move the current cell; they are used to restore it below.
      int currentRowInEntries = dataGridView.CurrentCell.RowIndex;
      int currentColumns      = dataGridView.CurrentCell.ColumnIndex;

      System.Windows.Forms.BindingSource bindingSource = dataGridView.DataSource as System.Windows.Forms.BindingSource;
      if (bindingSource != null)
        bindingSource.ResetBindings(false);
      dataGridView.CurrentCell = dataGridView.Rows[currentRowInEntries].Cells[currentColumns];

      base.OnCloseUp(eventargs);
    }
    #endregion
  }
  #endregion
}
