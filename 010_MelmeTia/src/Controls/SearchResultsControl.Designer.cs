namespace MelmeTia.Controls
{
    partial class SearchResultsControl
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        private void InitializeComponent()
        {
            this.SearchResultsLabel = new Telerik.WinControls.UI.RadLabel();
            this.searchResultsGridView = new Telerik.WinControls.UI.RadGridView();
            ((System.ComponentModel.ISupportInitialize)(this.SearchResultsLabel)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.searchResultsGridView)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.searchResultsGridView.MasterTemplate)).BeginInit();
            this.SuspendLayout();
            // 
            // SearchResultsLabel
            // 
            this.SearchResultsLabel.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.SearchResultsLabel.Location = new System.Drawing.Point(3, 3);
            this.SearchResultsLabel.Name = "SearchResultsLabel";
            this.SearchResultsLabel.Size = new System.Drawing.Size(192, 17);
            this.SearchResultsLabel.TabIndex = 0;
            this.SearchResultsLabel.Text = "Click item use arrow keys to scroll";
            // 
            // searchResultsGridView
            // 
            this.searchResultsGridView.BackColor = System.Drawing.SystemColors.Control;
            this.searchResultsGridView.Cursor = System.Windows.Forms.Cursors.Default;
            this.searchResultsGridView.Font = new System.Drawing.Font("Segoe UI", 8.25F);
            this.searchResultsGridView.ForeColor = System.Drawing.SystemColors.ControlText;
            this.searchResultsGridView.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.searchResultsGridView.Location = new System.Drawing.Point(6, 20);
            // 
            // searchResultsGridView.MasterTemplate
            // 
            this.searchResultsGridView.MasterTemplate.AllowAddNewRow = false;
            this.searchResultsGridView.MasterTemplate.AllowEditRow = false;
            this.searchResultsGridView.MasterTemplate.EnableGrouping = false;
            this.searchResultsGridView.Name = "searchResultsGridView";
            this.searchResultsGridView.NewRowEnterKeyMode = Telerik.WinControls.UI.RadGridViewNewRowEnterKeyMode.None;
            this.searchResultsGridView.Padding = new System.Windows.Forms.Padding(0, 0, 0, 1);
            this.searchResultsGridView.RightToLeft = System.Windows.Forms.RightToLeft.No;
            // 
            // 
            // 
            this.searchResultsGridView.RootElement.Padding = new System.Windows.Forms.Padding(0, 0, 0, 1);
            this.searchResultsGridView.ShowGroupPanel = false;
            this.searchResultsGridView.Size = new System.Drawing.Size(244, 285);
            this.searchResultsGridView.TabIndex = 3;
            this.searchResultsGridView.ViewRowFormatting += new Telerik.WinControls.UI.RowFormattingEventHandler(this.searchResultsGridView_ViewRowFormatting);
            this.searchResultsGridView.CellFormatting += new Telerik.WinControls.UI.CellFormattingEventHandler(this.searchResultsGridView_CellFormatting);
            this.searchResultsGridView.DoubleClick += new System.EventHandler(this.searchResultsGridView_DoubleClick);
            // 
            // SearchResultsControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.searchResultsGridView);
            this.Controls.Add(this.SearchResultsLabel);
            this.Name = "SearchResultsControl";
            this.Size = new System.Drawing.Size(251, 308);
            ((System.ComponentModel.ISupportInitialize)(this.SearchResultsLabel)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.searchResultsGridView.MasterTemplate)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.searchResultsGridView)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion

        private Telerik.WinControls.UI.RadLabel SearchResultsLabel;
        private Telerik.WinControls.UI.RadGridView searchResultsGridView;
    }
}
