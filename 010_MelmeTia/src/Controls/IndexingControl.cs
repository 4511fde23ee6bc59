/*
 * Builds and rebuilds a Windows Forms patient indexing form inside indexingPanel, filling it from
 * the FormStandardFields and FormCustomFields lists and from CurrentRecordingData.
 * ReloadIndexingForm first calls DisposeAndResetIndexingPanel, which disposes the previous panel
 * and creates a new one. It then stacks three-cell row tables in a single-column master table:
 * eight standard rows, one row per custom field chosen by its type code, then a comment label, a
 * comment box and a spacer. Each rebuild reads its starting values from the saved values in the
 * field lists, not from the controls, so ResetFields clears those values and then reloads. The
 * payer list comes from a per-user cache file or from the web service, and the two field lists and
 * UserID must be set before a reload.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Collections;
using RenbeTra.SmartFieldPackEditor;
using Telerik.WinControls.Layouts;
using Telerik.WinControls.UI;
using LandaRen.TraceVoice.Lib;
using LandaRen.TraceVoice.Lib.Utilities;
using MelmeTia.Controls;
using MelmeTia.localhost;
using LandaRen.Core.Utilities;
using System.Drawing;
using Encryption = LandaRen.TraceVoice.Lib.Utilities.Encryption;
using DateTimePicker = RenbeTra.SmartFieldPackEditor.DateTimePack.DateTimePicker;

namespace MelmeTia.Controls
{
    /// <summary>
    /// Patient indexing panel whose rows are built from scratch on each ReloadIndexingForm call:
    /// eight standard fields, then custom fields, then a comment.
    /// </summary>
    public class IndexingControl : UserControl
    {
        #region Props

        /// <summary>
        /// The custom field list read on each rebuild. ReloadIndexingForm skips custom rows when it
        /// is null, but ResetFields and GetCustomFieldRequiredValue enumerate it without a null
        /// check.
        /// </summary>
        public CustomFields FormCustomFields { get; set; }
        /// <summary>
        /// The standard field list, matched to rows by comparing FieldID with StandardFieldEnum
        /// values. Every standard row reads it, so it must be set before a rebuild; an exception
        /// here ends the rebuild in the outer catch.
        /// </summary>
        public StandardFields FormStandardFields { get; set; }

        /// <summary>
        /// Read once per rebuild into the comments box. Nothing in this class assigns it, so
        /// ResetFields leaves the comment as it was.
        /// </summary>
        public string Comment { get; set; }
        /// <summary>
        /// Names the per-user insurance cache file and, once encrypted, is the argument to the
        /// insurance web service call.
        /// </summary>
        public string UserID { get; set; }

        /// <summary>
        /// The selected recording. When its HL7VisitID is non-empty, every standard-field input is
        /// disabled on rebuild. Its VisitID and HL7VisitID fill the two hidden text boxes.
        /// </summary>
        public RecordingData CurrentRecordingData { get; set; }

        /// <summary>
        /// Width in pixels of the standard text boxes; the comments box uses this value plus 85,
        /// giving 210.
        /// </summary>
        const int DEFAULT_WIDTH = 125;
        const string LABEL_FONT = "Microsoft Sans Serif";
        const int LABEL_FONT_SIZE = 7;

        /// <summary>
        /// One-letter type codes compared against CustomField.FieldType. The same letter starts
        /// each custom control's name, so a number field with FieldID 12 gets the name "N12".
        /// </summary>
        const string CUSTOM_FIELD_TYPE_NUMBER = "N";
        const string CUSTOM_FIELD_TYPE_TEXT = "T";
        const string CUSTOM_FIELD_TYPE_SELECT = "S";
        const string CUSTOM_FIELD_TYPE_BOOLEAN = "B";
        const string CUSTOM_FIELD_TYPE_DATE = "D";
        const string CUSTOM_FIELD_TYPE_DATETIME = "A";

        /// <summary>
        /// Full path of the current user's insurance cache, reassigned from UserID on every
        /// rebuild.
        /// </summary>
        public string insuranceValuesCacheFile;

        private System.ComponentModel.IContainer components;
        private RadTextBox lastNameTextBox;
        private RadTextBox firstNameTextBox;
        private RadTextBox acctNumberTextBox;
        private RadTextBox mrnTextBox;
        /// <summary>
        /// Replaced by a new Panel on every rebuild, so any reference to the old instance points at
        /// a disposed control afterwards.
        /// </summary>
        public Panel indexingPanel;

        /// <summary>
        /// Raised by the last name, first name and account number text boxes when their text
        /// changes after the form is built. The MRN box does not raise it.
        /// </summary>
        public event EventHandler NameChanged;

        #endregion

        #region Constructors

        /// <summary>
        /// IndexingControl Constructor
        /// </summary>
        public IndexingControl()
        {
            Utility.AddToDiagnosticsLog("Inside IndexingControl Constructor");
            // Creates the initial indexingPanel, which the first reload disposes and replaces.
            InitializeComponent();
            BackColor = Utility.TraceYellow4;
        }

        #endregion

        #region Methods

        /// <summary>
        /// Builds a 150 by 25 flow panel holding a red asterisk label followed by the text label,
        /// both in the 7-point label font and anchored right.
        /// </summary>
        private FlowLayoutPanel BuildFormLabel(string controlName, string text, ContentAlignment contentAlignment, bool requiredFieldVisible)
        {
            var flowPanel = new FlowLayoutPanel();
            flowPanel.Name = controlName + "Panel";
            flowPanel.Height = 25;
            flowPanel.Width = 150;

            requiredFieldVisible = true;

            if (requiredFieldVisible)
            {
                var requiredField = new Label();
                requiredField.Name = controlName + "Required";
                requiredField.Font = new Font(LABEL_FONT, LABEL_FONT_SIZE);
                requiredField.ForeColor = Color.Red;
                requiredField.Margin = new Padding(1, 0, 0, 0);
                requiredField.Padding = new Padding(0, 0, 0, 0);
                requiredField.TextAlign = ContentAlignment.TopRight;
                requiredField.Text = "*";
                requiredField.Visible = true;
                requiredField.Width = 10;

                flowPanel.Anchor = AnchorStyles.Right;
                flowPanel.Controls.Add(requiredField);
            }

            // The label auto-sizes to its text, and the alignment passed in is applied to it.
            var label = new Label { TextAlign = contentAlignment };
            label.AutoSize = true;
            label.Name = controlName;
            label.Font = new Font(LABEL_FONT, LABEL_FONT_SIZE);
            label.TextAlign = contentAlignment;
            label.Margin = new Padding(1, 0, 0, 0);
            label.Padding = new Padding(0, 0, 0, 0);
            label.Text = text;
            label.Visible = true;
            label.Anchor = AnchorStyles.Right;
            flowPanel.Controls.Add(label);

            flowPanel.Anchor = AnchorStyles.Right;

            return flowPanel;
                
        }

        /// <summary>
        /// Creates a picker with no value, which shows the NullString mask and accepts the Delete
        /// and Backspace keys.
        /// </summary>
        private DateTimePicker BuildDateTimePicker(string controlName, bool includeTime)
        {
            var dateTimePicker = new DateTimePicker();

            dateTimePicker.Name = controlName;
            dateTimePicker.Value = null;
            dateTimePicker.Margin = new Padding(1, 0, 0, 0);
            dateTimePicker.Padding = new Padding(0, 0, 0, 0);
            dateTimePicker.NullString = "__/__/____";
            dateTimePicker.AcceptsDeleteKey = true;
            dateTimePicker.AcceptsBackSpaceKey = true;

            // Short format is the default; includeTime swaps in a custom format that adds the time
            // of day, used for the "A" custom field type.
            dateTimePicker.Format = DateTimePickerFormat.Short;
            
            if (includeTime)
            {
                dateTimePicker.Format = DateTimePickerFormat.Custom;
                dateTimePicker.CustomFormat = "g"; // For "01/05/2015 5:45 PM"
            }

            dateTimePicker.HighlightPackWhenDroppedDown = true;
            dateTimePicker.JumpToNextFieldOnEdition = true;

            // The lower bound matches the check in ReloadIndexingForm, which leaves the DOB and
            // admit pickers empty for saved dates that are not later than it.
            dateTimePicker.MaxDate = new DateTime(9998, 12, 31);
            dateTimePicker.MinDate = new DateTime(1900, 1, 1);

            return dateTimePicker;
        }

        /// <summary>
        /// Sets the given text before any handler is attached, so the TextChanged subscriptions
        /// that ReloadIndexingForm adds after this returns do not fire for the initial value.
        /// </summary>
        private RadTextBox BuildRadTextBox(string controlName, String textBoxValue, int width)
        {
            var textBox = new RadTextBox();
            textBox.Name = controlName;
            textBox.Text = textBoxValue;
            textBox.Width = width;
            textBox.Margin = new Padding(1, 0, 0, 0);
            textBox.Padding = new Padding(0, 0, 0, 0);

            return textBox;
        }

        /// <summary>
        /// Builds a bordered drop-down combo that still accepts free text, loads each entry from
        /// comboItems and sizes the combo to its widest entry. The foreach cast requires every
        /// entry to be a string.
        /// </summary>
        private ComboBox BuildComboBox(string controlName, ArrayList comboItems)
        {
            var comboBox = new ComboBoxWithBorder();
            comboBox.DropDownStyle = ComboBoxStyle.DropDown;
            comboBox.Name = controlName;
            comboBox.FlatStyle = FlatStyle.System;

            foreach (string item in comboItems)
            {
                comboBox.Items.Add(item);
            }

            // Width is measured with a Graphics object from the combo itself. If the longest item
            // measures 103.6 pixels, the cast truncates it to 103 and the width becomes 123; with
            // no items the width is 20. If measuring throws, the width stays at its default and
            // the finally block still disposes the Graphics object.
            var g = comboBox.CreateGraphics();
            try
            {
                float maxWidth = 0;
                foreach (var item in comboBox.Items)
                {
                    float fltWdth = g.MeasureString(item.ToString(), comboBox.Font).Width;

                    if (fltWdth > maxWidth)
                    {
                        maxWidth = fltWdth;
                    }
                }

                comboBox.Width = (int)maxWidth + 20;
            }
            catch { }
            finally
            {
                g.Dispose();
            }

            // Gray border when idle; comboBox_Enter switches it to yellow while the combo has
            // focus, and comboBox_Leave switches it back.
            comboBox.BorderColor = Utility.TraceGray4;

            comboBox.Margin = new Padding(1, 0, 0, 0);
            comboBox.Padding = new Padding(0, 0, 0, 0);

            comboBox.Enter += comboBox_Enter;
            comboBox.Leave += comboBox_Leave;

            return comboBox;
        }

        /// <summary>
        /// Shared by the combos from BuildComboBox and by the payer combo; the cast relies on every
        /// one of them being a ComboBoxWithBorder.
        /// </summary>
        private void comboBox_Leave(object sender, EventArgs e)
        {
            ((ComboBoxWithBorder)sender).BorderColor = Utility.TraceGray4;
        }

        private void comboBox_Enter(object sender, EventArgs e)
        {
            ((ComboBoxWithBorder)sender).BorderColor = Utility.TraceYellow;
        }

        /// <summary>
        /// Attached to Load in InitializeComponent. It does nothing, so the form rows appear only
        /// after ReloadIndexingForm is called.
        /// </summary>
        private void indexingControl_Load(object sender, EventArgs e)
        {
        }

        /// <summary>
        /// Disposes the controls it walks under indexingPanel, then the panel itself, and replaces
        /// the panel with a fresh empty one. The fresh panel is not placed on this control here;
        /// ReloadIndexingForm adds it. Any exception is swallowed, and if it happens before the
        /// replacement, indexingPanel still refers to the old instance.
        /// </summary>
        public void DisposeAndResetIndexingPanel()
        {
            try
            {
                // For the master table, it disposes each row table's controls, clears the row
                // table, and then disposes the row tables and the master table.
                foreach (Control myObjects in indexingPanel.Controls)
                {
                    if (myObjects.Name == "masterTable")
                    {
                        foreach (Control controlsInTable in myObjects.Controls)
                        {
                            if (controlsInTable is TableLayoutPanel)
                            {
                                for (int controls = controlsInTable.Controls.Count - 1; controls >= 0; controls--)
                                {
                                    if (controlsInTable.Controls[0] != null)
                                    {
                                        controlsInTable.Controls[0].Dispose();
                                    }
                                }

                                controlsInTable.Controls.Clear();
                            }
                            
                            controlsInTable.Dispose();
                        }
                        
                        myObjects.Dispose();
                    }

                    myObjects.Dispose();
                }

                // Disposing the panel also removes it from this control's Controls, so the
                // Contains check in ReloadIndexingForm later finds no panel and adds the new one.
                indexingPanel.Dispose();
                
                // The new panel gets a name, scrolling, margins and the designer's size, but no
                // Location, so it sits at the default origin once added.
                indexingPanel = new Panel();
                indexingPanel.Name = "indexingPanel";
                indexingPanel.AutoScroll = true;
                indexingPanel.Margin = new Padding(3, 3, 3, 3);
                indexingPanel.Size = new Size(252, 306);
            }
            catch{}
        }

        /// <summary>
        /// Requires FormCustomFields and FormStandardFields to be set; CurrentRecordingData may be
        /// null. A null list throws, because this method catches nothing.
        /// </summary>
        public void ResetFields()
        {
            // With no recording selected there is no CurrentRecordingData; the form's own field lists
            // are the selected recording's lists otherwise.
            if (CurrentRecordingData != null)
            {
                // Clears the recording's comment and both visit IDs, but not the Comment property,
                // which is what the rebuilt comments box shows.
                CurrentRecordingData.Comment = null;
                CurrentRecordingData.VisitID = null;
                CurrentRecordingData.HL7VisitID = null;
            }
            
            // Nulling the saved values is what resets the form, because ReloadIndexingForm takes
            // each control's starting value from them. Custom fields with a DefaultValue therefore
            // come back showing that default.
            foreach (CustomField customField in FormCustomFields.Fields)
            {
                customField.SavedValue = null;
            }

            foreach (StandardField standardField in FormStandardFields.Fields)
            {
                standardField.SavedValue = null;
            }
            
            
            // Blanks text boxes, date pickers and combos that sit directly inside the row tables.
            // Check boxes and the comments box, which sits directly in the master table, are not
            // touched here, and the reload below rebuilds all of them anyway.
            foreach (Control controlForm in indexingPanel.Controls)
            {
                if (controlForm.Name == "masterTable")
                {
                    foreach (Control controlTables in controlForm.Controls)
                    {
                        if (controlTables is TableLayoutPanel)
                        {
                            for (int index = 0; index < controlTables.Controls.Count; index++)
                            {
                                if (controlTables.Controls[index] is RadTextBox) 
                                {
                                    controlTables.Controls[index].Text = string.Empty;
                                }

                                if (controlTables.Controls[index] is DateTimePicker) 
                                {
                                    ((DateTimePicker)controlTables.Controls[index]).Value = null;
                                }

                                if (controlTables.Controls[index] is ComboBox)
                                {
                                    controlTables.Controls[index].Text = string.Empty;
                                }
                            }
                        }
                    }
                }
            }

            // Rebuilds from the now-empty saved values. If CurrentRecordingData is kept, its
            // cleared HL7VisitID also makes the standard fields editable again.
            ReloadIndexingForm();
        }

        /// <summary>
        /// Recreate the indexing form from scratch
        /// </summary>
        public void ReloadIndexingForm()
        {
            try
            {
                Utility.AddToDiagnosticsLog("Entered ReloadIndexingForm method");

                // Disposal and replacement come first, so every control below is added to the new
                // panel rather than the old one.
                DisposeAndResetIndexingPanel();
                
                // Two invisible text boxes hold the visit ID and the HL7 visit ID inside the panel
                // under fixed names; they stay empty when no recording is selected.
                var visitIDtextBox = new RadTextBox();

                visitIDtextBox.Name = "visitIDTextBox";
                visitIDtextBox.Visible = false;
                
                indexingPanel.Controls.Add(visitIDtextBox);

                var hl7VisitIDtextBox = new RadTextBox();

                hl7VisitIDtextBox.Name = "hl7VisitIDTextBox";
                hl7VisitIDtextBox.Visible = false;

                indexingPanel.Controls.Add(hl7VisitIDtextBox);

                // Standard inputs stay editable unless the recording has an HL7 visit ID; custom
                // fields and the comment are editable either way.
                var allowStandardFieldEdit = true;
                
                if (CurrentRecordingData != null)
                {
                    if (!string.IsNullOrEmpty(CurrentRecordingData.HL7VisitID))
                    {
                        allowStandardFieldEdit = false;
                    }

                    visitIDtextBox.Text = CurrentRecordingData.VisitID;
                    hl7VisitIDtextBox.Text = CurrentRecordingData.HL7VisitID;
                }
                
                
                // The master table layout panel will stack all rows
                var masterTable = new TableLayoutPanel();
                masterTable.BackColor = Utility.TraceYellow4;
                masterTable.Name = "masterTable";
                // A single column whose rows are set by index: standard fields use rows 0 to 7,
                // and later rows are numbered from rowCounter.
                masterTable.ColumnCount = 1;
                masterTable.AutoSize = true;
                masterTable.Width = 230;

                #region Patient Name

                // Each standard row is a three-cell table from GetTable: the label in column 0,
                // the input in column 1, and a red asterisk in column 2 that shows only when the
                // field is marked Required.
                var patientLastNameTextBox = BuildRadTextBox("patientLastNameTextBox", GetStandardFieldSavedValue(StandardFieldEnum.PatientLastName), DEFAULT_WIDTH);
                // Attached after BuildRadTextBox sets the saved value, so NameChanged fires only
                // on later edits. The MRN, insurance ID and payer inputs have no such handler.
                patientLastNameTextBox.TextChanged += BuildRadTextBox_TextChanged;
                patientLastNameTextBox.Enabled = allowStandardFieldEdit;

                var lastNameLabel = BuildStandardLabel("Last Name");
                var lastNameTable = GetTable();
                lastNameTable.Controls.Add(lastNameLabel, 0, 0);
                lastNameTable.Controls.Add(patientLastNameTextBox, 1, 0);

                var lastNameRequiredLabel = GetRequiredFieldLabel();
                lastNameRequiredLabel.Visible = GetStandardFieldRequiredValue(StandardFieldEnum.PatientLastName);
                lastNameTable.Controls.Add(lastNameRequiredLabel, 2, 0);

                masterTable.Controls.Add(lastNameTable, 0, 0);

                var firstNameLabel = BuildStandardLabel("First Name");
                var patientFirstNameTextBox = BuildRadTextBox("patientFirstNameTextBox", GetStandardFieldSavedValue(StandardFieldEnum.PatientFirstName), DEFAULT_WIDTH);
                patientFirstNameTextBox.TextChanged += BuildRadTextBox_TextChanged;
                patientFirstNameTextBox.Enabled = allowStandardFieldEdit;

                var firstNameTable = GetTable();

                var firstNameRequiredLabel = GetRequiredFieldLabel();
                firstNameRequiredLabel.Visible = GetStandardFieldRequiredValue(StandardFieldEnum.PatientFirstName);

                firstNameTable.Controls.Add(firstNameLabel, 0, 0);
                firstNameTable.Controls.Add(patientFirstNameTextBox, 1, 0);
                firstNameTable.Controls.Add(firstNameRequiredLabel, 2, 0);

                masterTable.Controls.Add(firstNameTable, 0, 1);

                var accountNumberLabel = BuildStandardLabel("Account #");
                var accountNumberTextBox = BuildRadTextBox("accountNumberTextBox", GetStandardFieldSavedValue(StandardFieldEnum.AccountNumber), DEFAULT_WIDTH);
                accountNumberTextBox.TextChanged += BuildRadTextBox_TextChanged;
                accountNumberTextBox.Enabled = allowStandardFieldEdit;

                var accountNumberTable = GetTable();

                var accountNumberRequiredLabel = GetRequiredFieldLabel();
                accountNumberRequiredLabel.Visible = GetStandardFieldRequiredValue(StandardFieldEnum.AccountNumber);

                accountNumberTable.Controls.Add(accountNumberLabel, 0, 0);
                accountNumberTable.Controls.Add(accountNumberTextBox, 1, 0);
                accountNumberTable.Controls.Add(accountNumberRequiredLabel, 2, 0);

                masterTable.Controls.Add(accountNumberTable, 0, 2);
                
                var mrnLabel = BuildStandardLabel("MRN");
                // This local variable hides the field of the same name; the row control is named
                // medicalRecordNumberTextBox.
                var mrnTextBox = BuildRadTextBox("medicalRecordNumberTextBox", GetStandardFieldSavedValue(StandardFieldEnum.MedicalRecordNumber), DEFAULT_WIDTH);
                mrnTextBox.Enabled = allowStandardFieldEdit;

                var mrnTable = GetTable();

                var mrnRequiredLabel = GetRequiredFieldLabel();
                mrnRequiredLabel.Visible = GetStandardFieldRequiredValue(StandardFieldEnum.MedicalRecordNumber);

                mrnTable.Controls.Add(mrnLabel, 0, 0);
                mrnTable.Controls.Add(mrnTextBox, 1, 0);
                mrnTable.Controls.Add(mrnRequiredLabel, 2, 0);

                masterTable.Controls.Add(mrnTable, 0, 3);

                #endregion

                #region Patient Demographics

                #region Date of Birth

                var dobLabel = BuildStandardLabel("DOB");
                var dobDateTimePicker = BuildDateTimePicker("dateOfBirth", false);

                // The saved value is parsed with Convert.ToDateTime under the current culture. A
                // string it cannot parse throws to the outer handler, which logs it, and the
                // master table is then never added to the panel.
                if (!string.IsNullOrEmpty(GetStandardFieldSavedValue(StandardFieldEnum.DateOfBirth)))
                {
                    DateTime tempDate = Convert.ToDateTime(GetStandardFieldSavedValue(StandardFieldEnum.DateOfBirth));
                    // Only dates later than the picker's MinDate are shown; a saved value equal to
                    // it or earlier leaves the picker at its null mask.
                    if (tempDate > new DateTime(1900, 1, 1))
                    {
                        dobDateTimePicker.Value = tempDate;
                    }
                }

                dobDateTimePicker.Enabled = allowStandardFieldEdit;

                var dobTable = GetTable();
                dobTable.Name = "dobTable";

                var dobRequiredLabel = GetRequiredFieldLabel();
                dobRequiredLabel.Visible = GetStandardFieldRequiredValue(StandardFieldEnum.DateOfBirth);

                dobTable.Controls.Add(dobLabel, 0, 0);
                dobTable.Controls.Add(dobDateTimePicker, 1, 0);
                dobTable.Controls.Add(dobRequiredLabel, 2, 0);

                masterTable.Controls.Add(dobTable, 0, 4);

                #endregion

                #region Insurance

                var insuranceIDLabel = BuildStandardLabel("Insurance ID");
                var insuranceIDTextBox = BuildRadTextBox("insuranceIDTextBox", GetStandardFieldSavedValue(StandardFieldEnum.PatientInsuranceID), DEFAULT_WIDTH);
                insuranceIDTextBox.Enabled = allowStandardFieldEdit;

                var insuranceIDTable = GetTable();
                insuranceIDTable.Name = "insuranceIDTable";

                var insuranceIDRequiredLabel = GetRequiredFieldLabel();
                insuranceIDRequiredLabel.Visible = GetStandardFieldRequiredValue(StandardFieldEnum.PatientInsuranceID);

                insuranceIDTable.Controls.Add(insuranceIDLabel, 0, 0);
                insuranceIDTable.Controls.Add(insuranceIDTextBox, 1, 0);
                insuranceIDTable.Controls.Add(insuranceIDRequiredLabel, 2, 0);

                masterTable.Controls.Add(insuranceIDTable, 0, 5);

                // The payer list is read from the cache file when the file was last accessed less
                // than 24 hours ago; otherwise it comes from the web service and the result is
                // written back to the cache.
                var payerArrayList = new ArrayList();

                // The service instance is obtained even when the cache is fresh, but it is called
                // only on the refresh paths.
                TraceService traceService = Utility.GetWebServiceInstance();

                // Recomputed on every rebuild, so a change of UserID switches to that user's cache
                // file.
                insuranceValuesCacheFile = UserManager.GetUserInsuranceCacheFileName(UserID).FullName;

                string[] payer;
                try
                {
                    if (File.Exists(insuranceValuesCacheFile))
                    {
                        // Age is judged by last access time, not write time. If the file was
                        // accessed 23 hours ago, the cache is read; if 25 hours ago, the service
                        // is called and the file is rewritten.
                        var fileDateTime = File.GetLastAccessTime(insuranceValuesCacheFile);
                        if (fileDateTime.AddHours(24) > DateTime.Now)
                        {
                            payer = (string[])Utility.GetObjectFromFile(insuranceValuesCacheFile);
                        }
                        else
                        {
                            payer = traceService.GetInsuranceValues(Encryption.EncryptString(UserID));
                            Utility.SaveObjectToFile(insuranceValuesCacheFile, payer);
                        }
                    }
                    else
                    {
                        payer = traceService.GetInsuranceValues(Encryption.EncryptString(UserID));
                        Utility.SaveObjectToFile(insuranceValuesCacheFile, payer);
                    }
                }
                catch (Exception Ex)
                {
                    // If the service call, the cache read or the cache write throws, the cached
                    // file, if present, is read again whatever its age; otherwise the list is
                    // empty. The exception is logged only after that read, so if this read also
                    // throws, the outer handler logs that exception instead.
                    payer = File.Exists(insuranceValuesCacheFile) ? (string[])Utility.GetObjectFromFile(insuranceValuesCacheFile) : new string[0];
                    Utility.AddToDiagnosticsLog("ERROR in ReloadIndexingForm method:" + Ex.ToString());
                }
                
                for (int i = 0; i < payer.Length; i++)
                {
                    payerArrayList.Add(payer[i]);
                }

                // Built inline like BuildComboBox, but with autocomplete, a payer-specific key
                // handler and 15 pixels of padding instead of 20. For a widest entry of 140.2
                // pixels, the width is 155.
                var payerComboBox = new ComboBoxWithBorder();
                payerComboBox.DropDownStyle = ComboBoxStyle.DropDown;
                payerComboBox.Name = "payerComboBox";
                payerComboBox.BorderColor = Utility.TraceGray4;
                payerComboBox.Enter += comboBox_Enter;
                payerComboBox.Leave += comboBox_Leave;
                payerComboBox.FlatStyle = FlatStyle.System;

                foreach (string item in payerArrayList)
                {
                    payerComboBox.Items.Add(item);
                }

                // The using block disposes the Graphics object even if measuring throws; unlike in
                // BuildComboBox, such an exception goes to the outer handler.
                using (Graphics g = payerComboBox.CreateGraphics())
                {
                    float maxWidth = 0;
                    foreach (var item in payerComboBox.Items)
                    {
                        float fltWdth = g.MeasureString(item.ToString(), payerComboBox.Font).Width;

                        if (fltWdth > maxWidth)
                        {
                            maxWidth = fltWdth;
                        }
                    }

                    payerComboBox.Width = (int)maxWidth + 15;
                }
                payerComboBox.Margin = new Padding(1, 0, 0, 0);
                payerComboBox.Padding = new Padding(0, 0, 0, 0);
                // The text is set to the saved payer even when it is not one of the list entries,
                // because the drop-down style accepts free text.
                payerComboBox.Text = GetStandardFieldSavedValue(StandardFieldEnum.Payer);
                payerComboBox.Enabled = allowStandardFieldEdit;
                // Suggestions are drawn from the loaded list entries as the user types.
                payerComboBox.AutoCompleteMode = AutoCompleteMode.Suggest;
                payerComboBox.AutoCompleteSource = AutoCompleteSource.ListItems;
                payerComboBox.KeyPress += payerComboBox_KeyPress;

                var payerLabel = BuildStandardLabel("Payer");

                var payerRequiredLabel = GetRequiredFieldLabel();
                payerRequiredLabel.Visible = GetStandardFieldRequiredValue(StandardFieldEnum.Payer);

                var payerTable = GetTable();
                payerTable.Name = "payerTable";

                payerTable.Controls.Add(payerLabel, 0, 0);
                payerTable.Controls.Add(payerComboBox, 1, 0);
                payerTable.Controls.Add(payerRequiredLabel, 2, 0);

                masterTable.Controls.Add(payerTable, 0, 6);
                #endregion

                #region Admit Date

                var admitDateLabel = BuildStandardLabel("Admit Date");

                var admitDateTimePicker = BuildDateTimePicker("admitDate", false);

                // Same parsing and lower-bound rule as the DOB row, including the outer handler
                // taking any value that cannot be parsed.
                if (!string.IsNullOrEmpty(GetStandardFieldSavedValue(StandardFieldEnum.AdmitDate)))
                {
                    DateTime tempDate = Convert.ToDateTime(GetStandardFieldSavedValue(StandardFieldEnum.AdmitDate));
                    if (tempDate > new DateTime(1900, 1, 1))
                    {
                        admitDateTimePicker.Value = tempDate;
                    }
                }

                admitDateTimePicker.Enabled = allowStandardFieldEdit;

                var admitDateTable = GetTable();

                admitDateTable.Name = "admitDateTable";

                var admitDateRequiredLabel = GetRequiredFieldLabel();
                admitDateRequiredLabel.Visible = GetStandardFieldRequiredValue(StandardFieldEnum.AdmitDate);

                admitDateTable.Controls.Add(admitDateLabel, 0, 0);
                admitDateTable.Controls.Add(admitDateTimePicker, 1, 0);
                admitDateTable.Controls.Add(admitDateRequiredLabel, 2, 0);

                masterTable.Controls.Add(admitDateTable, 0, 7);

                #endregion

                #endregion

                #region Custom Fields and Comments
                // Starts at 8 and is incremented before each add, so the first custom field lands
                // in row 9. With two custom fields, they use rows 9 and 10, the comments label 11,
                // the comments box 12 and the spacer 13.
                int rowCounter = 8;
                if(FormCustomFields!=null)
                {
                    foreach (CustomField customField in FormCustomFields.Fields)
                    {
                        RadTextBox customFieldTextBox;

                        // A FieldType that matches none of the codes adds no row and leaves
                        // rowCounter unchanged.
                        switch (customField.FieldType)
                        {
                            case CUSTOM_FIELD_TYPE_NUMBER:
                            case CUSTOM_FIELD_TYPE_TEXT:
                                customFieldTextBox = new RadTextBox();
                                // The name is the type code plus FieldID, the same scheme used for
                                // the combo, check box and picker controls below.
                                customFieldTextBox.Name = customField.FieldType + customField.FieldID;

                                if (!string.IsNullOrEmpty(customField.DefaultValue))
                                {
                                    customFieldTextBox.Text = customField.DefaultValue;
                                }

                                // A non-empty saved value overrides the default, which serves only
                                // as the starting text when nothing was saved.
                                if (!string.IsNullOrEmpty(customField.SavedValue))
                                {
                                    customFieldTextBox.Text = customField.SavedValue;
                                }

                                // Number fields are checked when focus leaves them; text fields
                                // accept anything.
                                if (customField.FieldType == CUSTOM_FIELD_TYPE_NUMBER)
                                {
                                    customFieldTextBox.Leave += CustomFieldNumericValidate;
                                }

                                Label customFieldLabel = BuildStandardLabel(customField.FieldName);
                                customFieldLabel.Name = customField.FieldName + "Label";

                                TableLayoutPanel customFieldTable = GetTable();
                                // Label, table and asterisk names come from FieldName, so two
                                // custom fields with the same name share those names, while the
                                // input's name comes from FieldID.
                                customFieldTable.Name = customField.FieldName + "Table";

                                Label requiredLabel = GetRequiredFieldLabel();
                                requiredLabel.Name = customField.FieldName + "RequiredLabel";
                                requiredLabel.Visible = GetCustomFieldRequiredValue(customField.FieldID);

                                customFieldTable.Controls.Add(customFieldLabel, 0, 0);
                                customFieldTable.Controls.Add(customFieldTextBox, 1, 0);
                                customFieldTable.Controls.Add(requiredLabel, 2, 0);

                                rowCounter = rowCounter + 1;
                                masterTable.Controls.Add(customFieldTable, 0, rowCounter);
                                break;
                            case CUSTOM_FIELD_TYPE_SELECT:
                                var comboValues = new ArrayList();
                                // ComboItems is copied into the ArrayList that BuildComboBox
                                // takes.
                                for (var i = 0; i < customField.ComboItems.Length; i++)
                                {
                                    comboValues.Add(customField.ComboItems[i]);
                                }

                                ComboBox customFieldCombo = BuildComboBox(customField.FieldType + customField.FieldID, comboValues);

                                if (!string.IsNullOrEmpty(customField.DefaultValue))
                                {
                                    customFieldCombo.SelectedItem = customField.DefaultValue;
                                }

                                // SelectedItem is set from the default first and then from the
                                // saved value when one exists, so the saved value wins.
                                if (!string.IsNullOrEmpty(customField.SavedValue))
                                {
                                    customFieldCombo.SelectedItem = customField.SavedValue;
                                }

                                Label customFieldComboLabel = BuildStandardLabel(customField.FieldName);
                                customFieldComboLabel.Name = customField.FieldName + "Label";

                                TableLayoutPanel customFieldComboTable = GetTable();
                                customFieldComboTable.Name = customField.FieldName + "Table";

                                Label requiredLabel1 = GetRequiredFieldLabel();
                                requiredLabel1.Name = customField.FieldName + "RequiredLabel";
                                requiredLabel1.Visible = GetCustomFieldRequiredValue(customField.FieldID);

                                customFieldComboTable.Controls.Add(customFieldComboLabel, 0, 0);
                                customFieldComboTable.Controls.Add(customFieldCombo, 1, 0);
                                customFieldComboTable.Controls.Add(requiredLabel1, 2, 0);

                                rowCounter = rowCounter + 1;
                                masterTable.Controls.Add(customFieldComboTable, 0, rowCounter);
                                break;
                            case CUSTOM_FIELD_TYPE_BOOLEAN:
                                // The check box shows the field name as its own text, in addition
                                // to the label in column 0.
                                CheckBox customFieldCheckBox = new CheckBox();

                                customFieldCheckBox.Name = customField.FieldType + customField.FieldID;

                                customFieldCheckBox.Text = customField.FieldName;
                                customFieldCheckBox.TextAlign = ContentAlignment.TopLeft;
                                customFieldCheckBox.Font = new Font(LABEL_FONT, LABEL_FONT_SIZE);

                                if (!string.IsNullOrEmpty(customField.DefaultValue))
                                {
                                    // Values are trimmed and parsed by Convert.ToBoolean, which
                                    // accepts "True" or "False" in any letter case. Other text,
                                    // such as "1", throws to the outer handler and ends the
                                    // rebuild.
                                    customFieldCheckBox.Checked = Convert.ToBoolean(customField.DefaultValue.Trim());
                                }

                                if (!string.IsNullOrEmpty(customField.SavedValue))
                                {
                                    customFieldCheckBox.Checked = Convert.ToBoolean(customField.SavedValue.Trim());
                                }

                                Label customFieldBooleanLabel = BuildStandardLabel(customField.FieldName);
                                customFieldBooleanLabel.Name = customField.FieldName + "Label";

                                TableLayoutPanel customFieldBooleanTable = GetTable();
                                customFieldBooleanTable.Name = customField.FieldName + "Table";

                                Label requiredLabel2 = GetRequiredFieldLabel();
                                requiredLabel2.Name = customField.FieldName + "RequiredLabel";
                                requiredLabel2.Visible = GetCustomFieldRequiredValue(customField.FieldID);

                                customFieldBooleanTable.Controls.Add(customFieldBooleanLabel, 0, 0);
                                customFieldBooleanTable.Controls.Add(customFieldCheckBox, 1, 0);
                                customFieldBooleanTable.Controls.Add(requiredLabel2, 2, 0);

                                rowCounter = rowCounter + 1;
                                masterTable.Controls.Add(customFieldBooleanTable, 0, rowCounter);
                                break;
                            case CUSTOM_FIELD_TYPE_DATE:
                            case CUSTOM_FIELD_TYPE_DATETIME:
                                // "D" builds a date-only picker and "A" builds one that includes
                                // the time.
                                bool includeTime = customField.FieldType == CUSTOM_FIELD_TYPE_DATETIME;

                                var customFieldDateTimePicker = BuildDateTimePicker(customField.FieldType + customField.FieldID, includeTime);
                                // Parsing failures here are swallowed. If the default parses but
                                // the saved value does not, the picker keeps the default; if
                                // neither parses, it stays null.
                                try
                                {
                                    if (!string.IsNullOrEmpty(customField.DefaultValue))
                                    {
                                        customFieldDateTimePicker.Value = Convert.ToDateTime(customField.DefaultValue.Trim());
                                    }

                                    if (!string.IsNullOrEmpty(customField.SavedValue))
                                    {
                                        customFieldDateTimePicker.Value = Convert.ToDateTime(customField.SavedValue.Trim());
                                    }
                                }
                                catch { }

                                customFieldDateTimePicker.Visible = true;

                                Label customFieldDateTimeLabel = BuildStandardLabel(customField.FieldName);
                                customFieldDateTimeLabel.Name = customField.FieldName + "Label";

                                TableLayoutPanel customFieldDateTimeTable = GetTable();
                                customFieldDateTimeTable.Name = customField.FieldName + "Table";

                                Label customFieldDateRequiredLabel = GetRequiredFieldLabel();
                                customFieldDateRequiredLabel.Name = customField.FieldName + "RequiredLabel";
                                customFieldDateRequiredLabel.Visible = GetCustomFieldRequiredValue(customField.FieldID);

                                customFieldDateTimeTable.Controls.Add(customFieldDateTimeLabel, 0, 0);
                                customFieldDateTimeTable.Controls.Add(customFieldDateTimePicker, 1, 0);
                                customFieldDateTimeTable.Controls.Add(customFieldDateRequiredLabel, 2, 0);

                                rowCounter = rowCounter + 1;
                                masterTable.Controls.Add(customFieldDateTimeTable, 0, rowCounter);
                                break;
                        }
                    }
                }

                // The comment takes two full-width rows in the master table, label above box,
                // rather than a three-cell row table.
                var commentsLabel = BuildStandardLabel("Comments:");
                commentsLabel.TextAlign = ContentAlignment.MiddleLeft;
                commentsLabel.Anchor = AnchorStyles.Left;

                var commentsTextBox = new RadTextBox();
                commentsTextBox.Name = "commentsTextBox";
                commentsTextBox.Width = DEFAULT_WIDTH + 85;
                commentsTextBox.Height = 80;
                commentsTextBox.Multiline = true;
                commentsTextBox.Visible = true;

                rowCounter = rowCounter + 1;
                masterTable.Controls.Add(commentsLabel, 0, rowCounter);
                rowCounter = rowCounter + 1;

                // Filled from the Comment property, not from CurrentRecordingData.
                commentsTextBox.Text = Comment;
                masterTable.Controls.Add(commentsTextBox, 0, rowCounter);

                // An empty label added as the final row, giving space below the comments box.
                Label vertSpc = BuildStandardLabel("");
                rowCounter = rowCounter + 1;
                masterTable.Controls.Add(vertSpc, 0, rowCounter);

                #endregion

                // The master table joins the panel only after every row has been built.
                indexingPanel.Controls.Add(masterTable);

                // The new panel from DisposeAndResetIndexingPanel is not yet attached, so it is
                // added here; the check keeps an already attached panel from being added twice.
                if (!this.Controls.Contains(indexingPanel))
                {
                    this.Controls.Add(indexingPanel);
                }

                Utility.AddToDiagnosticsLog("Finished ReloadIndexingForm method");
            }

            catch (Exception ex)
            {
                // Failures are only logged. The new panel is attached to this control only at the
                // end, so a failure leaves the control without a form panel until the next
                // successful reload.
                Utility.AddToDiagnosticsLog("ERROR Inside ReloadIndexingForm:" + ex.ToString());
            }
        }

        /// <summary>
        /// Marks a carriage return as handled, so the payer combo does not process the Enter key
        /// any further.
        /// </summary>
        void payerComboBox_KeyPress(object sender, KeyPressEventArgs e)
        {
            if (e.KeyChar == '\r')
            {
                e.Handled = true;
            }
        }

        /// <summary>
        /// Invokes NameChanged directly with null event args, so a handler must be attached before
        /// any name or account text changes.
        /// </summary>
        void BuildRadTextBox_TextChanged(object sender, EventArgs e)
        {
            NameChanged(this, null);
        }

        /// <summary>
        /// A red asterisk 8 pixels wide, which fits the 15-pixel third column of a row table;
        /// callers set Visible from the field's Required flag.
        /// </summary>
        private static Label GetRequiredFieldLabel()
        {
            return new Label { Font = new Font(LABEL_FONT, LABEL_FONT_SIZE), ForeColor = Color.Red, Text = "*", Visible = true, Width = 8};
        }

        /// <summary>
        /// An auto-sized, right-anchored label used in column 0 of each row, for the comments
        /// heading and for the spacer row.
        /// </summary>
        private static Label BuildStandardLabel(string labelText)
        {
            return new Label {Text = labelText, Width = 100, TextAlign = ContentAlignment.MiddleRight, Anchor = AnchorStyles.Right, AutoSize = true};
           
        }

        /// <summary>
        /// The column widths 90, 120 and 15 add up to the 225-pixel table width.
        /// </summary>
        private static TableLayoutPanel GetTable()
        {
            return new TableLayoutPanel {ColumnCount = 3, AutoSize = true, Width = 225, ColumnStyles = {
                                                                                                    new ColumnStyle(SizeType.Absolute, 90),
                                                                                                    new ColumnStyle(SizeType.Absolute, 120),
                                                                                                    new ColumnStyle(SizeType.Absolute, 15)
                                                                                                    }
            };
        }

        /// <summary>
        /// Returns the SavedValue of the first standard field whose FieldID equals the enum's
        /// integer value, or an empty string when none matches. The result is null when that
        /// field's SavedValue is null, as after ResetFields.
        /// </summary>
        private string GetStandardFieldSavedValue(StandardFieldEnum fieldValue)
        {
            var value = string.Empty;

            // The query runs twice, once for Count and once for First; with duplicate IDs, the
            // first in list order wins.
            var standardFields = from StandardField field in FormStandardFields.Fields
                                 where field.FieldID == (int)fieldValue
                                 select field;

            if (standardFields.Count() != 0)
            {
                value = standardFields.First().SavedValue;
            }

            return value;
        }
        /// <summary>
        /// Same lookup as GetStandardFieldSavedValue but returns Required. A field missing from the
        /// list counts as not required, so its asterisk stays hidden.
        /// </summary>
        private bool GetStandardFieldRequiredValue(StandardFieldEnum fieldValue)
        {
            bool value = false;

            var standardFields = from StandardField field in FormStandardFields.Fields
                                 where field.FieldID == (int)fieldValue
                                 select field;

            if (standardFields.Count() != 0)
            {
                value = standardFields.First().Required;
            }

            return value;
        }

        /// <summary>
        /// Finds the first custom field with this FieldID in FormCustomFields and returns its
        /// Required flag, or false when no field has that ID.
        /// </summary>
        private bool GetCustomFieldRequiredValue(int fieldID)
        {
            var value = false;

            var customFields = from CustomField field in FormCustomFields.Fields
                               where field.FieldID == fieldID
                               select field;
            if (customFields.Count() != 0)
            {
                value = customFields.First().Required;
            }

            return value;
        }

        /// <summary>
        /// Leave handler for number custom fields. Empty text passes, while non-empty text that
        /// StringExtensions.IsNumeric rejects shows a message and puts focus back on the box.
        /// </summary>
        private void CustomFieldNumericValidate(object sender, EventArgs e)
        {
            var textBox = (RadTextBox)sender;

            if (!StringExtensions.IsNumeric(textBox.Text) && !string.IsNullOrEmpty(textBox.Text))
            {
                MessageBox.Show("Number type custom field cannot contain non-numeric values");
                textBox.Select();
            }
        }

        /// <summary>
        /// A settable delegate property, separate from the NameChanged event that the name text
        /// boxes raise.
        /// </summary>
        public EventHandler patNameTextBox_TextChanged { get; set; }

        /// <summary>
        /// components is never assigned in InitializeComponent, so disposing normally runs only
        /// base.Dispose, which disposes the child controls attached at that time.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #endregion

        /// <summary>
        /// Creates the initial white indexingPanel at (3,2) and four text boxes, matches each
        /// BeginInit with an EndInit, and keeps layout suspended until all properties are set.
        /// </summary>
        private void InitializeComponent()
        {
            this.lastNameTextBox = new RadTextBox();
            this.firstNameTextBox = new RadTextBox();
            this.acctNumberTextBox = new RadTextBox();
            this.mrnTextBox = new RadTextBox();
            this.indexingPanel = new Panel();
            ((System.ComponentModel.ISupportInitialize)(this.lastNameTextBox)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.firstNameTextBox)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.acctNumberTextBox)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.mrnTextBox)).BeginInit();
            this.SuspendLayout();

            this.lastNameTextBox.Anchor = AnchorStyles.Left;
            this.lastNameTextBox.Location = new Point(82, 3);
            this.lastNameTextBox.Name = "lastNameTextBox";
            this.lastNameTextBox.NullText = "Patient Last Name";
            this.lastNameTextBox.Size = new Size(146, 20);
            this.lastNameTextBox.TabIndex = 1;
            this.lastNameTextBox.TabStop = false;

            this.firstNameTextBox.Anchor = AnchorStyles.Left;
            this.firstNameTextBox.Location = new Point(82, 27);
            this.firstNameTextBox.Name = "firstNameTextBox";
            this.firstNameTextBox.NullText = "Patient First Name";
            this.firstNameTextBox.Size = new Size(146, 20);
            this.firstNameTextBox.TabIndex = 3;
            this.firstNameTextBox.TabStop = false;

            this.acctNumberTextBox.Anchor = AnchorStyles.Left;
            this.acctNumberTextBox.Location = new Point(82, 52);
            this.acctNumberTextBox.Name = "acctNumberTextBox";
            this.acctNumberTextBox.NullText = "Patient Account Number";
            this.acctNumberTextBox.Size = new Size(146, 20);
            this.acctNumberTextBox.TabIndex = 5;
            this.acctNumberTextBox.TabStop = false;

            this.mrnTextBox.Anchor = AnchorStyles.Left;
            this.mrnTextBox.Location = new Point(82, 76);
            this.mrnTextBox.Name = "mrnTextBox";
            this.mrnTextBox.NullText = "Medical Record Number";
            this.mrnTextBox.Size = new Size(146, 20);
            this.mrnTextBox.TabIndex = 7;
            this.mrnTextBox.TabStop = false;

            this.indexingPanel.AutoScroll = true;
            this.indexingPanel.BackColor = Color.White;
            this.indexingPanel.Location = new Point(3, 2);
            this.indexingPanel.Name = "indexingPanel";
            this.indexingPanel.Size = new Size(252, 306);
            this.indexingPanel.TabIndex = 0;

            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.Controls.Add(this.indexingPanel);
            this.Margin = new Padding(0, 1, 1, 1);
            this.Name = "IndexingControl";
            this.Size = new Size(258, 311);
            this.Load += new EventHandler(this.indexingControl_Load);
            ((System.ComponentModel.ISupportInitialize)(this.lastNameTextBox)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.firstNameTextBox)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.acctNumberTextBox)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.mrnTextBox)).EndInit();
            this.ResumeLayout(false);
        }
    }
}
