/*
 * Renders a person's name in one of two ways, chosen by ViewMode: as editable inputs (prefix list,
 * three text boxes with required-field validators, suffix list) in a two-row table, or as one
 * encoded span of text. Names enter through DataSource, are pushed into the children by DataBind
 * and come back out through GetNameData. Children are otherwise built from Page.Load without
 * copying data. Static text mode keeps a ViewState snapshot of the five name parts so the text
 * survives postbacks, and input mode clears it.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Data;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.Design;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;

using LandaRen.Core.Contact;
using LandaRen.Core.UI.Web.Controls.Textboxes;


namespace LandaRen.Core.UI.Web.Controls.Contact
{
  [DefaultProperty("Text"),
	 ToolboxData("<{0}:StructuredPersonalName runat=server></{0}:StructuredPersonalName>"),
	 Designer(typeof(StructuredPersonalNameDesigner))]
  public class StructuredPersonalName : WebControl, INamingContainer
  {
    #region [ Data Members ]

    public const string LEGACY_CSS_MODE = "NameLegacyCssMode";
    public const string FIRST_NAME_CSS_CLASS = "firstNameTextBox";
    public const string MIDDLE_NAME_CSS_CLASS = "middleNameTextBox";
    public const string LAST_NAME_CSS_CLASS = "lastNameTextBox";
    public const string PREFIX_CSS_CLASS = "namePrefixList";
    public const string SUFFIX_CSS_CLASS = "nameSuffixList";

    // !Information! You need to edit "StructuredPersonalNameDesigner" class below to add capability for these
    // properties to be available at design time.

    private ArrayList arrSuffixCodes = new ArrayList();

    /// <summary>
    /// Filled on first read whenever the list is empty, so the constructor's binding sees all
    /// eleven entries. The leading single space is the blank first option that SetDropDownSelection
    /// falls back to.
    /// </summary>
    public ArrayList SuffixCodes
    {
      get
      {
        if (arrSuffixCodes.Count == 0)
        {
          arrSuffixCodes.Add(" ");
          arrSuffixCodes.Add("Jr.");
          arrSuffixCodes.Add("Sr.");
          arrSuffixCodes.Add("MD");
          arrSuffixCodes.Add("PHD");
          arrSuffixCodes.Add("DDS");
          arrSuffixCodes.Add("ESQ");
          arrSuffixCodes.Add("II");
          arrSuffixCodes.Add("III");
          arrSuffixCodes.Add("IV");
          arrSuffixCodes.Add("V");
        }

        return arrSuffixCodes;
      }
    }

    private ArrayList arrPrefixCodes = new ArrayList();

    /// <summary>
    /// Same lazy fill as SuffixCodes with six entries, the first a single space acting as the blank
    /// default prefix.
    /// </summary>
    public ArrayList PrefixCodes
    {
      get
      {
        if (arrPrefixCodes.Count == 0)
        {
          arrPrefixCodes.Add(" ");
          arrPrefixCodes.Add("DR");
          arrPrefixCodes.Add("ML");
          arrPrefixCodes.Add("RN");
          arrPrefixCodes.Add("REV");
          arrPrefixCodes.Add("SS");
        }

        return arrPrefixCodes;
      }
    }

    // Using property access (get/set) vs. property methods (GetValue/SetValue) as
    // this properties may need to be databound.
    [
      Bindable(true),
      Category("Behavior"),
      DefaultValue("")
    ]
    public int MaxLength_FirstName
    {
      get
      {
        return nMaxFirstLen;
      }

      set
      {
        nMaxFirstLen = value;
      }
    }

    /// <summary>
    /// The length limits live in plain fields, not ViewState, so this control does not carry a
    /// value set from code across a postback; 255 applies until set again. The middle and last
    /// limits below behave the same.
    /// </summary>
    private int nMaxFirstLen = 255;


    // Using property access (get/set) vs. property methods (GetValue/SetValue) as
    // this properties may need to be databound.
    [
      Bindable(true),
      Category("Behavior"),
      DefaultValue("")
    ]
    public int MaxLength_MiddleName
    {
      get
      {
        return nMaxMiddleLen;
      }

      set
      {
        nMaxMiddleLen = value;
      }
    }

    private int nMaxMiddleLen = 255;


    // Using property access (get/set) vs. property methods (GetValue/SetValue) as
    // this properties may need to be databound.
    [
      Bindable(true),
      Category("Behavior"),
      DefaultValue("")
    ]
    public int MaxLength_LastName
    {
      get
      {
        return nMaxLastLen;
      }

      set
      {
        nMaxLastLen = value;
      }
    }

    private int nMaxLastLen = 255;


    [
      Bindable(true),
      Category("Behavior"),
      DefaultValue("true")
    ]
    public bool ShowPrefix
    {
      get
      {
        // The first read of an unset flag stores true in ViewState, so unset reads as true;
        // ShowMiddleName, ShowSuffix and the three Is...Required flags work the same way.
        if (ViewState["ShowPrefix"] == null)
        {
          ViewState["ShowPrefix"] = true;
        }

        return (bool)ViewState["ShowPrefix"];
      }

      set
      {
        ViewState["ShowPrefix"] = value;
      }
    }


    [
      Bindable(true),
      Category("Behavior"),
      DefaultValue("true")
    ]
    public bool ShowMiddleName
    {
      get
      {
        if (ViewState["ShowMiddleName"] == null)
        {
          ViewState["ShowMiddleName"] = true;
        }

        return (bool)ViewState["ShowMiddleName"];
      }

      set
      {
        ViewState["ShowMiddleName"] = value;
      }
    }


    [
      Bindable(true),
      Category("Behavior"),
      DefaultValue("true")
    ]
    public bool ShowSuffix
    {
      get
      {
        if (ViewState["ShowSuffix"] == null)
        {
          ViewState["ShowSuffix"] = true;
        }

        return (bool)ViewState["ShowSuffix"];
      }

      set
      {
        ViewState["ShowSuffix"] = value;
      }
    }


    /// <summary>
    /// Stored as its int value and unboxed back to NameViewMode on read; the default Controls is
    /// written on the first read.
    /// </summary>
    public NameViewMode ViewMode
    {
      get
      {
        if (ViewState["ViewMode"] == null)
        {
          ViewState["ViewMode"] = NameViewMode.Controls;
        }

        return (NameViewMode)ViewState["ViewMode"];
      }

      set
      {
        ViewState["ViewMode"] = (int)value;
      }
    }


    /// <summary>
    /// Defaults to Title; the value is copied onto the NameData in the DataSource setter,
    /// GetNameData and CreateChildControls.
    /// </summary>
    public NameCaseEnum NameCase
    {
      get
      {
        if (ViewState["NameCase"] == null)
        {
          ViewState["NameCase"] = NameCaseEnum.Title;
        }

        return (NameCaseEnum)ViewState["NameCase"];
      }

      set
      {
        ViewState["NameCase"] = (int)value;
      }
    }


    public bool IsMiddleNameRequired
    {
      get
      {
        if (ViewState["IsMiddleNameRequired"] == null)
        {
          ViewState["IsMiddleNameRequired"] = true;
        }

        return (bool)ViewState["IsMiddleNameRequired"];
      }

      set
      {
        ViewState["IsMiddleNameRequired"] = value;
      }
    }


    public bool IsFirstNameRequired
    {
      get
      {
        if (ViewState["IsFirstNameRequired"] == null)
        {
          ViewState["IsFirstNameRequired"] = true;
        }

        return (bool)ViewState["IsFirstNameRequired"];
      }

      set
      {
        ViewState["IsFirstNameRequired"] = value;
      }
    }


    public bool IsLastNameRequired
    {
      get
      {
        if (ViewState["IsLastNameRequired"] == null)
        {
          ViewState["IsLastNameRequired"] = true;
        }

        return (bool)ViewState["IsLastNameRequired"];
      }

      set
      {
        ViewState["IsLastNameRequired"] = value;
      }
    }


    /// <summary>
    /// Starts as an empty NameData so CreateChildControls and GetNameData can run before anything
    /// is bound.
    /// </summary>
    private NameData dsNameData = new NameData();

    NameControlLabels nameLabels = new NameControlLabels();

    /// <summary>
    /// Cuts text to at most max characters and returns null unchanged; for example "Anne" with max
    /// 1 gives "A", while text no longer than max comes back as is.
    /// </summary>
    public static string LimitText(string text, int max)
    {
      if (text == null)
      {
        return text;
      }
      if (text.Length <= max)
      {
        return text;
      }

      return text.Substring(0, max);
    }

    #endregion


    public NameControlLabels ControlLabels
    {
      get { return nameLabels; }
      set { nameLabels = value; }
    }
    /// <summary>
    /// Each child is created once per control instance and reused: every rebuild clears Controls
    /// and adds these same objects back, so their Text and selection carry over between builds.
    /// </summary>
    ColoredTextBox FirstName = new ColoredTextBox();
    ColoredTextBox MiddleName = new ColoredTextBox();
    ColoredTextBox LastName = new ColoredTextBox();
    DropDownList Prefix = new DropDownList();
    DropDownList Suffix = new DropDownList();
    /// <summary>
    /// Enabled on each validator is reset from the Is...Required flags on every input-mode build,
    /// overriding the constructor's true.
    /// </summary>
    public RequiredFieldValidator RequiredFieldValidator_First = new RequiredFieldValidator();
    public RequiredFieldValidator RequiredFieldValidator_Middle = new RequiredFieldValidator();
    public RequiredFieldValidator RequiredFieldValidator_Last = new RequiredFieldValidator();


    /// <summary>
    /// Defers building to the page's Load event, where EnsureChildControls runs
    /// CreateChildControls(false) only if DataBind has not already built the children.
    /// </summary>
    protected override void OnInit(EventArgs e)
    {
      Page.Load += new EventHandler(Page_Load);
    }

    private void Page_Load(object sender, EventArgs e)
    {
      // Don't call CreateChildControls directly
      EnsureChildControls();
    }

    [
      Bindable(true),
      Category("Behavior"),
      DefaultValue("")
    ]
    public string OnClientChange
    {
      get
      {
        return (string)ViewState["OnClientChange"];
      }

      set
      {
        ViewState["OnClientChange"] = value;
      }
    }

    private const string ONCHANGE = "onchange";

    #region [ Methods ]
    #region [ Constructors ]

    /// <summary>
    /// Binds both lists to their code lists and gives each child a fixed ID. Each validator's
    /// ControlToValidate must equal its text box's ID, so renaming one means renaming the other.
    /// </summary>
    public StructuredPersonalName()
    {
      if (Prefix != null)
      {
        Prefix.ID = "drpNamePrefix";
        Prefix.DataSource = PrefixCodes;
        Prefix.DataBind();
      }

      if (Suffix != null)
      {
        Suffix.ID = "drpNameSuffix";
        Suffix.DataSource = SuffixCodes;
        Suffix.DataBind();
      }

      FirstName.ID = "txtNameFirst";
      MiddleName.ID = "txtNameMiddle";
      LastName.ID = "txtNameLast";

      RequiredFieldValidator_First.ID = "requiredNameFirst";
      RequiredFieldValidator_First.Enabled = true;
      RequiredFieldValidator_First.Display = ValidatorDisplay.Dynamic;
      RequiredFieldValidator_First.ErrorMessage = "*";
      RequiredFieldValidator_First.ControlToValidate = "txtNameFirst";

      RequiredFieldValidator_Middle.ID = "requiredNameMiddle";
      RequiredFieldValidator_Middle.Enabled = true;
      RequiredFieldValidator_Middle.Display = ValidatorDisplay.Dynamic;
      RequiredFieldValidator_Middle.ErrorMessage = "*";
      RequiredFieldValidator_Middle.ControlToValidate = "txtNameMiddle";

      RequiredFieldValidator_Last.ID = "requiredNameLast";
      RequiredFieldValidator_Last.Enabled = true;
      RequiredFieldValidator_Last.Display = ValidatorDisplay.Dynamic;
      RequiredFieldValidator_Last.ErrorMessage = "*";
      RequiredFieldValidator_Last.ControlToValidate = "txtNameLast";
    }

    #endregion


    #region [ Properties ]

    public object DataSource
    {
      // Returns the same NameData instance every time, so a caller that casts it and changes
      // fields changes the control's bound data.
      get { return dsNameData; }
      set
      {
        // Types are compared exactly, so a subclass of NameData, DataRow or DataRowView is
        // rejected with ApplicationException; a null value fails on the GetType call itself.
        if (value.GetType() != typeof(NameData) &&
            value.GetType() != typeof(DataRow) &&
            value.GetType() != typeof(DataRowView))
        {
          throw new ApplicationException("DataSource must be of type NameData, DataRowView or DataRow");
        }

        // A row replaces the bound data with a fresh NameData carrying the current NameCase, while
        // a NameData value is stored as given.
        NameData nd = new NameData();
        nd.NameCase = NameCase;

        if (value.GetType() == typeof(DataRow) || value.GetType() == typeof(DataRowView))
        {
          DataRow dr;

          if (value.GetType() == typeof(DataRowView))
          {
            dr = ((DataRowView)value).Row;
          }
          else
          {
            dr = (DataRow)value;
          }

          // Only a table with a FirstName column is read, and it then also needs LastName,
          // MiddleName, Prefix and Suffix columns or the row indexer throws. DBNull values become
          // empty strings through ToString, and without FirstName the new NameData stays empty.
          if (dr.Table.Columns.Contains("FirstName"))
          {
            nd.FirstName = dr["FirstName"].ToString();
            nd.LastName = dr["LastName"].ToString();
            nd.MiddleName = dr["MiddleName"].ToString();
            nd.Prefix = dr["Prefix"].ToString();
            nd.Suffix = dr["Suffix"].ToString();
          }
        }
        else
        {
          nd = (NameData)value;
        }

        dsNameData = nd;
      }
    }

    public NameData GetNameData()
    {
      // Implementation note 7/29/2010:  This method should ONLY be to set up the return value.  Anything else
      // will make the return value be set twice with the DataBinding and wipe out any changes to the return
      // NameData that we want to preserve.  

      NameData nd = (NameData)DataSource;
      // The result is built on the bound NameData instance itself, so after this call the returned
      // object and DataSource are the same object.
      nd.NameCase = NameCase;

      // The snapshot keys are non-null only after a static text build, so that mode returns the
      // saved values. Input mode clears them, so it reads the text boxes and list selections.
      if (this.ViewState["_spn_FirstName"] != null)
      {
        nd.FirstName = (string)this.ViewState["_spn_FirstName"];
        nd.MiddleName = (string)this.ViewState["_spn_MiddleName"];
        nd.LastName = (string)this.ViewState["_spn_LastName"];
        nd.Prefix = (string)this.ViewState["_spn_Prefix"];
        nd.Suffix = (string)this.ViewState["_spn_Suffix"];
      }
      else
      {
        nd.FirstName = FirstName.Text;
        nd.MiddleName = MiddleName.Text;
        nd.LastName = LastName.Text;
        // A DropDownList with items reports its first item as SelectedItem when nothing was
        // chosen, so an untouched list yields the single space.
        nd.Prefix = Prefix.SelectedItem.Value;
        nd.Suffix = Suffix.SelectedItem.Value;
      }

      // Decoding and then encoding means text that is already encoded is not encoded twice. For
      // example, "&amp;" stays "&amp;" while "&" becomes "&amp;". Prefix and suffix are not
      // encoded.
      nd.FirstName = HtmlEncode(nd.FirstName, true);
      nd.MiddleName = HtmlEncode(nd.MiddleName, true);
      nd.LastName = HtmlEncode(nd.LastName, true);

      return nd;
    }

    /// <summary>
    /// Returns an empty string for null or empty input; with bEncode false it only decodes, so
    /// "&amp;amp;" becomes "&amp;".
    /// </summary>
    public static string HtmlEncode(string text, bool bEncode)
    {
      if (string.IsNullOrEmpty(text))
      {
        return "";
      }

      if (bEncode)
      {
        return HttpUtility.HtmlEncode(HttpUtility.HtmlDecode(text));
      }

      return HttpUtility.HtmlDecode(text);
    }

    #endregion


    #region [ Event Handlers ]

    /// <summary>
    /// Replaces the base implementation with a direct call to OnDataBinding, whose rebuild from
    /// DataSource is the whole binding step.
    /// </summary>
    public override void DataBind()
    {
      // Must be created here as a necessary step in DataBinding
      OnDataBinding(new EventArgs());
    }

    protected override void OnDataBinding(EventArgs e)
    {
      base.OnDataBinding(e);

      this.Controls.Clear();
      // Passing true copies DataSource values into the inputs, or in static text mode refreshes
      // the ViewState snapshot.
      CreateChildControls(true);

      // Drops saved child state so values restored from the previous request do not overwrite the
      // freshly bound text and selections.
      if (HasChildViewState)
      {
        ClearChildViewState();
      }
      // Marks the children as built so the later EnsureChildControls from Page.Load does not
      // rebuild them without the data.
      ChildControlsCreated = true;

      if (!IsTrackingViewState)
      {
        TrackViewState();
      }
    }


    /// <summary>
    /// Sets fixed CSS class names. When a ValidationGroup is set, it is copied to every input and
    /// validator so they validate together; an empty group leaves the children's own settings
    /// untouched.
    /// </summary>
    protected override void OnPreRender(EventArgs e)
    {
      AssignIndividualStyleSheetClassesToControls();

      // Assign the ValidationGroup
      if (!String.IsNullOrEmpty(ValidationGroup))
      {
        FirstName.ValidationGroup = this.ValidationGroup;
        MiddleName.ValidationGroup = this.ValidationGroup;
        LastName.ValidationGroup = this.ValidationGroup;
        Prefix.ValidationGroup = this.ValidationGroup;
        Suffix.ValidationGroup = this.ValidationGroup;
        RequiredFieldValidator_First.ValidationGroup = this.ValidationGroup;
        RequiredFieldValidator_Middle.ValidationGroup = this.ValidationGroup;
        RequiredFieldValidator_Last.ValidationGroup = this.ValidationGroup;
      }
    }
    #endregion


    #region [ Development Methods ]

    /// <summary>
    /// The current selection is cleared first because a DropDownList cannot render with two
    /// selected items. An unknown value, such as "Mr" in the prefix list, falls back to index 0,
    /// the blank entry.
    /// </summary>
    private void SetDropDownSelection(DropDownList ControlID, string SelectionValue)
    {
      ListItem findItem;
      findItem = ControlID.Items.FindByValue(SelectionValue);

      if (findItem != null)
      {
        ControlID.SelectedItem.Selected = false;
        findItem.Selected = true;
      }
      else
      {
        ControlID.SelectedIndex = 0;
      }
    }

    /// <summary>
    /// Add the individual style sheet classes to the controls box after they've been created.
    /// </summary>
    /// <remarks>
    /// This is required before this message was created because each of the controls contained values from their own
    /// properties rather than a common style sheet class.  This is no longer the case.  Individual controls can be
    /// located in the style sheet class by the class name specified here.
    /// </remarks>
    protected void AssignIndividualStyleSheetClassesToControls()
    {
      FirstName.CssClass = FIRST_NAME_CSS_CLASS;
      MiddleName.CssClass = MIDDLE_NAME_CSS_CLASS;
      LastName.CssClass = LAST_NAME_CSS_CLASS;

      Prefix.CssClass = PREFIX_CSS_CLASS;
      Suffix.CssClass = SUFFIX_CSS_CLASS;
    }



    protected override void CreateChildControls()
    {
      CreateChildControls(false);
    }

    /// <summary>
    /// Builds the children for the current ViewMode. useDataSource true (from DataBind) pushes
    /// DataSource values into the inputs; false (from EnsureChildControls) leaves the inputs
    /// holding whatever they already have.
    /// </summary>
    public void CreateChildControls(bool useDataSource)
    {
      this.Controls.Clear();
      // This is the DataSource instance itself, so setting NameCase here changes the bound object.
      NameData nd = (NameData)DataSource;
      nd.NameCase = NameCase;


      // DO NOT DELETE!!  Needed for consistancy when setting name string.
      if (ViewMode == NameViewMode.StaticText)
      {
        // The snapshot is taken on a data bind or when none exists yet. DataSource lives in a
        // plain field that is not persisted, so on a later rebuild the saved values are the only
        // copy.
        if (useDataSource || ViewState["_spn_FirstName"] == null)
        {
          ViewState["_spn_FirstName"] = nd.FirstName;
          ViewState["_spn_MiddleName"] = nd.MiddleName;
          ViewState["_spn_LastName"] = nd.LastName;
          ViewState["_spn_Prefix"] = nd.Prefix;
          ViewState["_spn_Suffix"] = nd.Suffix;
        }
        else
        {
          // Without a data bind the saved snapshot is the source of the displayed name.
          nd.FirstName = (string)ViewState["_spn_FirstName"];
          nd.MiddleName = (string)ViewState["_spn_MiddleName"];
          nd.LastName = (string)ViewState["_spn_LastName"];
          nd.Prefix = (string)ViewState["_spn_Prefix"];
          nd.Suffix = (string)ViewState["_spn_Suffix"];
        }

        // Encoded with the decode-then-encode HtmlEncode, so a name that already contains entities
        // is not encoded twice.
        string strNameDisplayPlain = nd.ToString();

        HtmlGenericControl span = new HtmlGenericControl("span");

        // NOTE: This string comparison is required for the programmmer to ensure that it
        //       can be executed in the Visual Studio designer.  Otherwise, a razor template
        //       may cause an exception (unable to parse previousPage) while the designer
        //       is editing some other aspect of the page.
        if (!((CssClass ?? "") == ""))
        {
          span.Attributes["class"] = this.CssClass;
        }
        span.Controls.Add(new LiteralControl(HtmlEncode(strNameDisplayPlain, true)));
        // The span has no separate inputs, so the control's own TabIndex takes TabIndexStart.
        TabIndex = TabIndexStart;
        this.Controls.Add(span);
        return;
      }

      // Use Table for 100% browser compatibility
      Table tbl = new Table();

      tbl.Font.Name = this.Font.Name;
      tbl.Font.Size = this.Font.Size;
      tbl.ForeColor = this.ForeColor;
      tbl.Font.Italic = this.Font.Italic;
      tbl.Font.Bold = this.Font.Bold;
      tbl.CellPadding = 0;
      tbl.CellSpacing = 0;


      FirstName.Width = Width_FirstName;
      FirstName.Columns = 10;
      FirstName.MaxLength = MaxLength_FirstName;
      RequiredFieldValidator_First.Enabled = IsFirstNameRequired;
      FirstName.Attributes.Add(ONCHANGE, OnClientChange);
      MiddleName.Width = Width_MiddleName;
      // A limit of one character, such as an initial, gets a one-column box; any other limit gets
      // ten columns.
      if (MaxLength_MiddleName == 1)
      {
        MiddleName.Columns = 1;
      }
      else
      {
        MiddleName.Columns = 10;
      }
      MiddleName.MaxLength = MaxLength_MiddleName;
      RequiredFieldValidator_Middle.Enabled = IsMiddleNameRequired;
      MiddleName.Attributes.Add(ONCHANGE, OnClientChange);
      LastName.Width = Width_LastName;
      LastName.Columns = 15;
      LastName.MaxLength = MaxLength_LastName;
      RequiredFieldValidator_Last.Enabled = IsLastNameRequired;
      LastName.Attributes.Add(ONCHANGE, OnClientChange);


      // Row 0 holds labels and row 1 the inputs. Cells are added in the same order (prefix, first,
      // middle, last, suffix) and skipped by the same Show flags, so each label sits above its
      // input. Cells[0] refers to the prefix only because the prefix is added first.
      tbl.Rows.Add(new TableRow());
      tbl.Rows[0].VerticalAlign = VerticalAlign.Top;

      // Only show the Prefix if it's enabled
      if (ShowPrefix == true)
      {
        // Add the default Prefix column
        tbl.Rows[0].Cells.Add(new TableCell());

        // Set the Prefix column to the label value
        tbl.Rows[0].Cells[0].Text = ControlLabels.Prefix;
      }

      // Add column 1
      TableCell col = new TableCell();
      tbl.Rows[0].Cells.Add(col);

      col.CssClass = this.CssClass;
      col.Text = ControlLabels.FirstName;

      // Only show the Middle name column when the property is enabled
      if (ShowMiddleName == true)
      {
        // Add column 2
        col = new TableCell();
        tbl.Rows[0].Cells.Add(col);

        col.CssClass = this.CssClass;
        col.Text = ControlLabels.MiddleName;
      }

      // Add column 3
      col = new TableCell();
      tbl.Rows[0].Cells.Add(col);

      col.CssClass = this.CssClass;
      col.Text = ControlLabels.LastName;

      // Only show the Suffix column when the property is enabled
      if (ShowSuffix == true)
      {
        // Add column 4
        col = new TableCell();
        tbl.Rows[0].Cells.Add(col);

        col.CssClass = this.CssClass;
        col.Text = ControlLabels.Suffix;
      }

      tbl.Font.Name = this.Font.Name;
      tbl.Font.Size = this.Font.Size;
      tbl.ForeColor = this.ForeColor;

      FirstName.Width = Width_FirstName;
      FirstName.MaxLength = MaxLength_FirstName;
      MiddleName.Width = Width_MiddleName;
      MiddleName.MaxLength = MaxLength_MiddleName;
      LastName.Width = Width_LastName;
      LastName.MaxLength = MaxLength_LastName;
      // Overrides the earlier assignment so a hidden middle name is not required, even when
      // IsMiddleNameRequired is true.
      RequiredFieldValidator_Middle.Enabled = IsMiddleNameRequired && ShowMiddleName;


      if (useDataSource)
      {
        // Values are cut to the box limits; for example, a middle name "Anne" with
        // MaxLength_MiddleName 1 shows "A".
        FirstName.Text = LimitText(nd.FirstName, MaxLength_FirstName);
        MiddleName.Text = LimitText(nd.MiddleName, MaxLength_MiddleName);
        LastName.Text = LimitText(nd.LastName, MaxLength_LastName);

        SetDropDownSelection(Prefix, nd.Prefix);
        SetDropDownSelection(Suffix, nd.Suffix);
      }


      tbl.Rows.Add(new TableRow());
      tbl.Rows[1].VerticalAlign = VerticalAlign.Top;

      // Only show the Prefix if it's enabled
      if (ShowPrefix == true)
      {
        Prefix.Attributes.Add(ONCHANGE, OnClientChange);

        // Add the default Prefix column
        tbl.Rows[1].Cells.Add(new TableCell());
        tbl.Rows[1].Cells[0].Controls.Add(Prefix);
      }

      // Add FirstName
      TableCell dataBoxCell = new TableCell();
      tbl.Rows[1].Cells.Add(dataBoxCell);

      dataBoxCell.CssClass = this.CssClass;
      dataBoxCell.Controls.Add(FirstName);
      // Each validator goes in the same cell right after its text box, so its "*" appears beside
      // that box.
      dataBoxCell.Controls.Add(RequiredFieldValidator_First);

      // Add Middle name when the middle name property is enabled
      if (ShowMiddleName == true)
      {
        dataBoxCell = new TableCell();
        tbl.Rows[1].Cells.Add(dataBoxCell);

        dataBoxCell.CssClass = this.CssClass;
        dataBoxCell.Controls.Add(MiddleName);
        dataBoxCell.Controls.Add(RequiredFieldValidator_Middle);
      }

      // Add Last name
      dataBoxCell = new TableCell();
      tbl.Rows[1].Cells.Add(dataBoxCell);

      dataBoxCell.CssClass = this.CssClass;
      dataBoxCell.Controls.Add(LastName);
      dataBoxCell.Controls.Add(RequiredFieldValidator_Last);

      // Only show the Suffix column when the property is enabled
      if (ShowSuffix == true)
      {
        Suffix.Attributes.Add(ONCHANGE, OnClientChange);

        // Add the Suffix field
        dataBoxCell = new TableCell();
        tbl.Rows[1].Cells.Add(dataBoxCell);

        dataBoxCell.CssClass = this.CssClass;
        dataBoxCell.Controls.Add(Suffix);
      }

      this.Controls.Add(tbl);

      // Nulling the snapshot is how GetNameData tells it is in input mode and must read the text
      // boxes.
      ViewState["_spn_FirstName"] = null;
      ViewState["_spn_MiddleName"] = null;
      ViewState["_spn_LastName"] = null;
      ViewState["_spn_Prefix"] = null;
      ViewState["_spn_Suffix"] = null;

      // Tab order runs prefix, first, middle, last, suffix upward from TabIndexStart; a start of 5
      // gives 5 through 9, and hidden inputs still take their numbers. The short cast wraps for
      // starts above 32763.
      Prefix.TabIndex = TabIndexStart;
      FirstName.TabIndex = (short)(TabIndexStart + 1);
      MiddleName.TabIndex = (short)(TabIndexStart + 2);
      LastName.TabIndex = (short)(TabIndexStart + 3);
      Suffix.TabIndex = (short)(TabIndexStart + 4);
    }
    #endregion


    #endregion

    /// <summary>
    /// Returns an empty string when never set, which OnPreRender treats as no group.
    /// </summary>
    public string ValidationGroup
    {
      get
      {
        if (this.ViewState["ValidationGroup"] != null)
        {
          return (string)this.ViewState["ValidationGroup"];
        }
        return string.Empty;
      }
      set
      {
        this.ViewState["ValidationGroup"] = value;
      }
    }

    #region [ Properties ]

    /// <summary>
    /// These auto-properties keep their values only on the current control instance; nothing here
    /// writes them to ViewState.
    /// </summary>
    [
		Bindable(true),
		Category("Appearance"),
		DefaultValue(0)
		]
    public short TabIndexStart
    {
      get;
      set;
    }

    [
		Bindable(true),
		Category("Appearance"),
		DefaultValue("")
		]
    public Unit Width_FirstName
    {
      get;
      set;
    }

    [
		Bindable(true),
		Category("Appearance"),
		DefaultValue("")
		]
    public Unit Width_MiddleName
    {
      get;
      set;
    }

    [
		Bindable(true),
		Category("Appearance"),
		DefaultValue("")
		]
    public Unit Width_LastName
    {
      get;
      set;
    }

    #endregion
  }
}
