/*
 * Produces the markup a design surface shows for StructuredPersonalName: a sample input table laid
 * out like the runtime one, or a label of placeholder words for static text mode. Both read only
 * the control's Show flags, widths, length limits, labels and styling, then render a throwaway
 * control to a string through GetRenderHtml. Any exception becomes a placeholder message through
 * GetErrorDesignTimeHtml.
 */
using System;
using System.Web.UI.Design;
using System.Web.UI.WebControls;
using System.IO;
using System.Web.UI;


namespace LandaRen.Core.UI.Web.Controls.Contact
{
  public class StructuredPersonalNameDesigner : ControlDesigner
  {
    public override string GetDesignTimeHtml()
    {
      try
      {
        StructuredPersonalName s = (StructuredPersonalName)this.Component;
        // Each ViewMode value has its own case; any other value renders an error paragraph.
        switch (s.ViewMode)
        {
          case NameViewMode.Controls:
            Panel p = new Panel();
            BuildSampleNameControl(s, ref p);
            return GetRenderHtml(p);

          case NameViewMode.StaticText:
            Label l = new Label();
            if (s.ShowPrefix)
            {
              l.Text = "Pre ";
            }
            l.Text += "First ";
            // The middle part is the initial "M" when the limit is one and the word Middle when it
            // is larger. It is left out when the limit is zero or less, even if ShowMiddleName is
            // true.
            if (s.ShowMiddleName && s.MaxLength_MiddleName == 1)
            {
              l.Text += "M ";
            }
            else if (s.ShowMiddleName && s.MaxLength_MiddleName > 1)
            {
              l.Text += "Middle ";
            }
            l.Text += "Last ";
            if (s.ShowSuffix)
            {
              l.Text += " Suf";
            }
            // Trim removes only the ends; with no prefix, a middle limit of 255 and no suffix, the
            // text becomes "First Middle Last".
            l.Text = l.Text.Trim();
            return GetRenderHtml(l);
          default:
            return "<P>Error!</P>";
        }
      }
      catch (Exception ex)
      {
        // Any exception while building the preview is shown as a placeholder instead of reaching
        // the designer.
        return this.GetErrorDesignTimeHtml(ex);
      }
    }


    /// <summary>
    /// Same truncation as StructuredPersonalName.LimitText, used here to shorten the sample middle
    /// name.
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


    /// <summary>
    /// Mirrors the runtime input table's cell order and Show flags, but uses plain TextBox and
    /// DropDownList instances with fixed sample text and items and no validators.
    /// </summary>
    private void BuildSampleNameControl(StructuredPersonalName spn, ref Panel panel)
    {
      TextBox orFirstName = new TextBox();
      TextBox orMiddleName = new TextBox();
      TextBox orLastName = new TextBox();
      DropDownList orPrefix = new DropDownList();
      DropDownList orSuffix = new DropDownList();
      Table tbl = new Table();

      tbl.Font.Name = spn.Font.Name;
      tbl.Font.Size = spn.Font.Size;
      tbl.ForeColor = spn.ForeColor;
      tbl.Font.Italic = spn.Font.Italic;
      tbl.Font.Bold = spn.Font.Bold;

      orFirstName.Width = spn.Width_FirstName;
      orFirstName.Columns = 10;
      orFirstName.MaxLength = spn.MaxLength_FirstName;

      orMiddleName.Width = spn.Width_MiddleName;
      if (spn.MaxLength_MiddleName == 1)
      {
        orMiddleName.Columns = 1;
      }
      else
      {
        orMiddleName.Columns = 10;
      }
      orMiddleName.MaxLength = spn.MaxLength_MiddleName;

      orLastName.Width = spn.Width_LastName;
      orLastName.Columns = 15;
      orLastName.MaxLength = spn.MaxLength_LastName;


      // BUILD TABLE
      // Add 1st Table Row
      tbl.Rows.Add(new TableRow());
      tbl.Rows[0].VerticalAlign = VerticalAlign.Top;

      // Only show the Prefix if it's enabled
      if (spn.ShowPrefix == true)
      {
        // Add the default Prefix column
        tbl.Rows[0].Cells.Add(new TableCell());

        // Set the Prefix column to the label value
        tbl.Rows[0].Cells[0].Text = spn.ControlLabels.Prefix;
      }

      // Add column 1
      TableCell col = new TableCell();
      tbl.Rows[0].Cells.Add(col);

      col.CssClass = spn.CssClass;
      col.Text = spn.ControlLabels.FirstName;

      // Only show the Middle name column when the property is enabled
      if (spn.ShowMiddleName == true)
      {
        // Add column 2
        col = new TableCell();
        tbl.Rows[0].Cells.Add(col);

        col.CssClass = spn.CssClass;
        col.Text = spn.ControlLabels.MiddleName;
      }

      // Add column 3
      col = new TableCell();
      tbl.Rows[0].Cells.Add(col);

      col.CssClass = spn.CssClass;
      col.Text = spn.ControlLabels.LastName;

      // Only show the Suffix column when the property is enabled
      if (spn.ShowSuffix == true)
      {
        // Add column 4
        col = new TableCell();
        tbl.Rows[0].Cells.Add(col);

        col.CssClass = spn.CssClass;
        col.Text = spn.ControlLabels.Suffix;
      }

      // END: 1st Table Row

      // Add 2nd Table Row
      tbl.Font.Name = spn.Font.Name;
      tbl.Font.Size = spn.Font.Size;
      tbl.ForeColor = spn.ForeColor;

      orFirstName.Width = spn.Width_FirstName;
      orFirstName.MaxLength = spn.MaxLength_FirstName;
      orMiddleName.Width = spn.Width_MiddleName;
      orMiddleName.MaxLength = spn.MaxLength_MiddleName;
      orLastName.Width = spn.Width_LastName;
      orLastName.MaxLength = spn.MaxLength_LastName;



      orFirstName.Text = "First";
      // A one-character limit shows "M", the same initial the static text preview uses.
      orMiddleName.Text = LimitText("Middle", spn.MaxLength_MiddleName);
      orLastName.Text = "Last";

      orPrefix.Items.Add(new ListItem(" ", " "));
      orPrefix.Items.Add(new ListItem("Mr", "Mr"));
      orPrefix.Items.Add(new ListItem("Ms", "Ms"));


      orSuffix.Items.Add(new ListItem(" ", " "));
      orSuffix.Items.Add(new ListItem("II", "II"));
      orSuffix.Items.Add(new ListItem("III", "III"));


      tbl.Rows.Add(new TableRow());
      tbl.Rows[1].VerticalAlign = VerticalAlign.Top;

      // Only show the Prefix if it's enabled
      if (spn.ShowPrefix == true)
      {
        // Add the default Prefix column
        tbl.Rows[1].Cells.Add(new TableCell());
        tbl.Rows[1].Cells[0].Controls.Add(orPrefix);
      }

      // Add FirstName
      TableCell dataBoxCell = new TableCell();
      tbl.Rows[1].Cells.Add(dataBoxCell);

      dataBoxCell.CssClass = spn.CssClass;
      dataBoxCell.Controls.Add(orFirstName);

      // Add Middle name when the middle name property is enabled
      if (spn.ShowMiddleName == true)
      {
        dataBoxCell = new TableCell();
        tbl.Rows[1].Cells.Add(dataBoxCell);

        dataBoxCell.CssClass = spn.CssClass;
        dataBoxCell.Controls.Add(orMiddleName);
      }

      // Add Last name
      dataBoxCell = new TableCell();
      tbl.Rows[1].Cells.Add(dataBoxCell);

      dataBoxCell.CssClass = spn.CssClass;
      dataBoxCell.Controls.Add(orLastName);

      // Only show the Suffix column when the property is enabled
      if (spn.ShowSuffix == true)
      {
        // Add the Suffix field
        dataBoxCell = new TableCell();
        tbl.Rows[1].Cells.Add(dataBoxCell);

        dataBoxCell.CssClass = spn.CssClass;
        dataBoxCell.Controls.Add(orSuffix);
      }


      panel.Controls.Add(tbl);
    }



    /// <summary>
    /// Renders the control and its children into a string without adding the control to any page.
    /// </summary>
    private string GetRenderHtml(Control control)
    {
      StringWriter sw = new StringWriter();
      HtmlTextWriter w = new HtmlTextWriter(sw);
      control.RenderControl(w);
      return sw.ToString();
    }



    /// <summary>
    /// Wraps the exception message in the placeholder box built by CreatePlaceHolderDesignTimeHtml.
    /// </summary>
    protected override string GetErrorDesignTimeHtml(Exception e)
    {
      string strMsg;
      strMsg = "There was an error and the name control cannot be displayed: " +
               "<br>" +
               "Exception: " + e.Message;
      return CreatePlaceHolderDesignTimeHtml(strMsg);
    }
  }
}
