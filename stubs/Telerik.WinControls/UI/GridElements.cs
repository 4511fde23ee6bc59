// Stand-in for Telerik WinControls' grid (not served by any registry): the row and cell elements that
// the grid hands to its formatting and screen-tip events, the rows' data, and the screen tips.
using System;
using System.Drawing;
using System.Net;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace Telerik.WinControls.UI
{
    /// <summary>A row of the grid and the item it is bound to.</summary>
    public class GridViewRowInfo
    {
        internal GridViewRowInfo(DataGridViewRow row)
        {
            Row = row;
        }

        internal DataGridViewRow Row { get; private set; }

        public object DataBoundItem
        {
            get { return Row != null ? Row.DataBoundItem : null; }
        }
    }

    /// <summary>A row as the formatting event sees it: the colour set here is painted when DrawFill is true.</summary>
    public class GridRowElement : RadElement
    {
        internal GridRowElement(GridViewRowInfo rowInfo)
        {
            RowInfo = rowInfo;
            NumberOfColors = 1;
        }

        public GridViewRowInfo RowInfo { get; private set; }

        public int NumberOfColors { get; set; }

        public bool DrawFill { get; set; }
    }

    /// <summary>The header row with the column titles.</summary>
    public class GridTableHeaderRowElement : GridRowElement
    {
        internal GridTableHeaderRowElement()
            : base(null)
        {
        }
    }

    public class GridDataRowElement : GridRowElement
    {
        internal GridDataRowElement(GridViewRowInfo rowInfo)
            : base(rowInfo)
        {
        }
    }

    public class GridCellElement : RadElement
    {
        internal GridCellElement(int columnIndex, GridViewRowInfo rowInfo)
        {
            ColumnIndex = columnIndex;
            RowInfo = rowInfo;
        }

        public int ColumnIndex { get; private set; }

        public GridViewRowInfo RowInfo { get; private set; }

        /// <summary>Image drawn in the cell (shown by image columns).</summary>
        public Image Image { get; set; }

        /// <summary>Screen tip shown while the mouse is over the cell.</summary>
        public RadScreenTipElement ScreenTip { get; set; }
    }

    public class GridDataCellElement : GridCellElement
    {
        internal GridDataCellElement(int columnIndex, GridViewRowInfo rowInfo)
            : base(columnIndex, rowInfo)
        {
        }
    }

    public class GridHeaderCellElement : GridCellElement
    {
        internal GridHeaderCellElement(int columnIndex)
            : base(columnIndex, null)
        {
        }
    }

    public delegate void CellFormattingEventHandler(object sender, CellFormattingEventArgs e);

    public class CellFormattingEventArgs : EventArgs
    {
        public CellFormattingEventArgs(GridCellElement cellElement)
        {
            CellElement = cellElement;
        }

        public GridCellElement CellElement { get; private set; }
    }

    public delegate void RowFormattingEventHandler(object sender, RowFormattingEventArgs e);

    public class RowFormattingEventArgs : EventArgs
    {
        public RowFormattingEventArgs(GridRowElement rowElement)
        {
            RowElement = rowElement;
        }

        public GridRowElement RowElement { get; private set; }
    }

    /// <summary>A text element of a screen tip.</summary>
    public class RadLabelElement : RadElement
    {
    }

    /// <summary>A rich tooltip: a caption (which may use &lt;b&gt; and &lt;br&gt; markup) and a main text.</summary>
    public class RadScreenTipElement : RadElement
    {
        public RadScreenTipElement()
        {
            CaptionLabel = new RadLabelElement();
            MainTextLabel = new RadLabelElement();
        }

        public RadLabelElement CaptionLabel { get; private set; }

        public RadLabelElement MainTextLabel { get; private set; }

        public bool EnableCustomSize { get; set; }

        /// <summary>The tip as plain tooltip text: line breaks kept, other markup dropped.</summary>
        public string ToPlainText()
        {
            string caption = Regex.Replace(CaptionLabel.Text ?? string.Empty, @"<br\s*/?>", "\n", RegexOptions.IgnoreCase);
            caption = WebUtility.HtmlDecode(Regex.Replace(caption, "<[^>]*>", string.Empty));
            return string.IsNullOrEmpty(MainTextLabel.Text) ? caption : caption + "\n" + MainTextLabel.Text;
        }
    }

    public class RadOffice2007ScreenTipElement : RadScreenTipElement
    {
    }
}
