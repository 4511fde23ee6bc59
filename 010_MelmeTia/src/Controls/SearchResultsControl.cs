/*
 * Looks up patients from search criteria and either reports a single match at once or lists
 * several matches in a grid for the user to pick from. DoSearch collects the saved values of
 * FormStandardFields and passes them to DoSearchWithParams, which encrypts each criterion and the
 * UserID, calls the web service's patient search, then decrypts and deserializes the reply into
 * PatientSearchItem records. One result raises PatientSelected directly; any other count is bound
 * to the grid and its columns are arranged. Double-clicking a row raises PatientSelected for that
 * row, and hovering a data cell shows a screen tip with the details the grid hides.
 * FormStandardFields and UserID need to be set before a search runs.
 */
using System;
using System.Windows.Forms;
using Telerik.WinControls;
using Telerik.WinControls.UI;
using System.Drawing;
using LandaRen.TraceVoice.Lib;
using LandaRen.TraceVoice.Lib.ServiceObjects;
using LandaRen.TraceVoice.Lib.Utilities;
using MelmeTia.localhost;
using MelmeTia.Properties;
using StandardField = MelmeTia.localhost.StandardField;
using StandardFields = MelmeTia.localhost.StandardFields;

namespace MelmeTia.Controls
{
    public partial class SearchResultsControl : UserControl
    {
        public event EventHandler IndexViewSwitch;
        /// <summary>
        /// Raised with the chosen search item, either straight from a search that returns exactly
        /// one match or from a double-clicked row.
        /// </summary>
        public event PatientSelectedEventHandler PatientSelected;
        public delegate void PatientSelectedEventHandler(object sender, SelectedPatientEventArgs e);

        /// <summary>
        /// Source of the criteria DoSearch reads; each field is matched by its FieldID.
        /// </summary>
        public StandardFields FormStandardFields { get; set; }
        /// <summary>
        /// Sent encrypted with every search request.
        /// </summary>
        public string UserID { get; set; }

        public SearchResultsControl()
        {
            Utility.AddToDiagnosticsLog("Inside SearchResultsControl Constructor");
            InitializeComponent();
        }

        /// <summary>
        /// Each criterion starts as an empty string, so a criterion with no matching field on the
        /// form is still sent, as an empty value.
        /// </summary>
        public void DoSearch()
        {
            var lastName = string.Empty;
            var firstName = string.Empty;
            var accountNumber = string.Empty;
            var mrn = string.Empty;
            var dateOfBirth = string.Empty;
            var insuranceNumber = string.Empty;
            var payer = string.Empty;

            // Fields whose FieldID matches none of the seven cases are ignored; if an ID appears
            // twice, the later field's SavedValue wins.
            foreach (StandardField field in FormStandardFields.Fields)
            {
                switch (field.FieldID)
                {
                    case (int)StandardFieldEnum.PatientLastName:
                        lastName = field.SavedValue;
                        break;
                    case (int)StandardFieldEnum.PatientFirstName:
                        firstName = field.SavedValue;
                        break;
                    case (int)StandardFieldEnum.AccountNumber:
                        accountNumber = field.SavedValue;
                        break;
                    case (int)StandardFieldEnum.MedicalRecordNumber:
                        mrn = field.SavedValue;
                        break;
                    case (int)StandardFieldEnum.DateOfBirth:
                        dateOfBirth = field.SavedValue;
                        break;
                    case (int)StandardFieldEnum.Payer:
                        payer = field.SavedValue;
                        break;
                    case (int)StandardFieldEnum.PatientInsuranceID:
                        insuranceNumber = field.SavedValue;
                        break;
                }
            }

            DoSearchWithParams(lastName, firstName, accountNumber, mrn, dateOfBirth, insuranceNumber, payer);
        }

        public void DoSearchWithParams(string lastName, string firstName, string accountNumber, string mrn, string dateBirth, string insuranceID, string payer)
        {

            Utility.AddToDiagnosticsLog("Inside SearchResultsControl DoSearch method");
            // Logs only whether the MRN is empty, never its value.
            Utility.AddToDiagnosticsLog("Inside SearchResultsControl DoSearch method mrn set to:" + (string.IsNullOrEmpty(mrn) ? "<empty>" : "<redacted>"));


            // Every criterion is encrypted before the call, empty ones included, so the service
            // receives all seven in the same encrypted form.
            lastName = Encryption.EncryptString(lastName);
            firstName = Encryption.EncryptString(firstName);
            accountNumber = Encryption.EncryptString(accountNumber);
            mrn = Encryption.EncryptString(mrn);
            dateBirth = Encryption.EncryptString(dateBirth);
            payer = Encryption.EncryptString(payer);
            insuranceID = Encryption.EncryptString(insuranceID);


            // The service returns an encrypted serialized payload: it is decrypted first, then
            // deserialized and cast to an array of search items.
            var srchResults =
                (PatientSearchItem[])
                Encryption.DeserializeObject(Encryption.Decrypt(Utility.GetWebServiceInstance().PatientSearch(lastName,
                    firstName, accountNumber, mrn, dateBirth, insuranceID, payer, Encryption.EncryptString(UserID))));

            // With exactly one match the grid is never bound or styled and the item is reported at
            // once. Zero matches fall through and bind an empty grid.
            if (srchResults.Length == 1)
            {
                PatientSelected(this, new SelectedPatientEventArgs(srchResults[0]));
                Utility.AddToDiagnosticsLog("Finished SearchResultsControl DoSearch method");
                return;
            }

            #region Column layout

            // Set when at least one result has an Hl7VisitID; it decides whether the icon column
            // is added below.
            bool hasHL7 = false;
            for (int i = 0; i < srchResults.Length; i++)
            {
                if (!string.IsNullOrEmpty(srchResults[i].Hl7VisitID))
                {
                    hasHL7 = true;
                }
            }


            searchResultsGridView.BackColor = Utility.TraceBlue;
            searchResultsGridView.TableElement.BorderColor = Utility.TraceBlue;
            searchResultsGridView.TableElement.AlternatingRowColor = Utility.TraceYellow3;
            searchResultsGridView.TableElement.BorderBottomColor = Utility.TraceBlue;
            searchResultsGridView.MasterTemplate.ShowRowHeaderColumn = false;


            searchResultsGridView.ScreenTipNeeded += searchResultsGridView_ScreenTipNeeded;
            // Binding the array creates columns named after PatientSearchItem properties, and the
            // name lookups below depend on those names.
            this.searchResultsGridView.DataSource = srchResults;

            // These hidden values stay reachable through the hover screen tip built in
            // ShowScreenTipForCell.
            searchResultsGridView.Columns["VisitID"].IsVisible = false;
            searchResultsGridView.Columns["Hl7VisitID"].IsVisible = false;
            searchResultsGridView.Columns["AccountNumber"].IsVisible = false;
            searchResultsGridView.Columns["MedicalRecordNumber"].IsVisible = false;
            searchResultsGridView.Columns["InsuranceProvider"].IsVisible = false;
            searchResultsGridView.Columns["InsurancePolicyNumber"].IsVisible = false;
            searchResultsGridView.Columns["AdmitDate"].IsVisible = false;

            if (hasHL7)
            {
                // Skips the insert when an icon column is already present, so a later search does
                // not add a second one.
                if (searchResultsGridView.Columns["HL7Icon"] == null)
                {
                    GridViewImageColumn imgColumn = new GridViewImageColumn("HL7Icon");
                    imgColumn.HeaderText = string.Empty;
                    imgColumn.Width = 21;

                    // Put at index 0 because searchResultsGridView_CellFormatting draws the HL7
                    // icon only in the cell at column index 0.
                    this.searchResultsGridView.Columns.Insert(0, imgColumn);
                }
            }

            // Short headers and fixed widths let the three visible columns fit the narrow grid;
            // for example, 70 + 70 + 67 = 207 of its 244 pixels, or 228 with the 21-pixel icon
            // column.
            searchResultsGridView.Columns["LastName"].HeaderText = "Last";
            searchResultsGridView.Columns["LastName"].Width = 70;
            searchResultsGridView.Columns["FirstName"].HeaderText = "First";
            searchResultsGridView.Columns["FirstName"].Width = 70;
            searchResultsGridView.Columns["DateOfBirth"].HeaderText = "DOB";
            searchResultsGridView.Columns["DateOfBirth"].Width = 67;
            #endregion

            Utility.AddToDiagnosticsLog("Finished SearchResultsControl DoSearch method");
        }



        private void updateLink_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            // Reports the item bound to the first selected row as the chosen patient.
            var item = (PatientSearchItem)searchResultsGridView.SelectedRows[0].DataBoundItem;

            PatientSelected(this, new SelectedPatientEventArgs(item));
        }


        /// <summary>
        /// Fills the tip from the row's bound item, not from the cell, so every cell of a row shows
        /// the same details.
        /// </summary>
        private void ShowScreenTipForCell(GridDataCellElement cell)
        {
            PatientSearchItem itemhere = (PatientSearchItem)cell.RowInfo.DataBoundItem;
            RadOffice2007ScreenTipElement screenTip = new RadOffice2007ScreenTipElement();
            screenTip.CaptionLabel.Margin = new Padding(3);

            // The caption uses Telerik's HTML-like markup so each label is bold and each value
            // sits on its own line.
            string toolTipText = string.Format(@"<html><b>Acct Number:</b> {0}<br><b>MRN:</b> {1}<br><b>Admit Date:</b> {2}<br><b>Insurance Provider:</b> {3}<br><b>Insurance Policy Number:</b> {4}<br><b>Status:</b> {5}<br><b>Site:</b> {6}", itemhere.AccountNumber, itemhere.MedicalRecordNumber, itemhere.AdmitDate, itemhere.InsuranceProvider, itemhere.InsurancePolicyNumber, itemhere.PatientType, itemhere.SiteID);
            screenTip.CaptionLabel.Text = toolTipText;

            // The main text is cleared so that only the caption shows.
            screenTip.MainTextLabel.Text = string.Empty;
            screenTip.EnableCustomSize = false;
            cell.ScreenTip = screenTip;
        }

        void searchResultsGridView_ScreenTipNeeded(object sender, ScreenTipNeededEventArgs e)
        {
            // Only data cells get a tip; header and other elements are passed over.
            GridDataCellElement cell = e.Item as GridDataCellElement;
            if (cell == null) return;
            ShowScreenTipForCell(cell);
        }


        private void searchResultsGridView_DoubleClick(object sender, EventArgs e)
        {
            // A double-click with no selected row, such as on an empty grid, does nothing.
            if (searchResultsGridView.SelectedRows.Count == 0) return;

            var item = (PatientSearchItem)searchResultsGridView.SelectedRows[0].DataBoundItem;

            PatientSelected(this, new SelectedPatientEventArgs(item));
        }

        private void searchResultsGridView_CellFormatting(object sender, CellFormattingEventArgs e)
        {
            try
            {
                // Only the first column is handled, which is where the HL7 icon column is
                // inserted.
                if (e.CellElement.ColumnIndex == 0)
                {
                    var item = (PatientSearchItem)e.CellElement.RowInfo.DataBoundItem;

                    if (!string.IsNullOrEmpty(item.Hl7VisitID))
                    {
                        // The image is either set or cleared on each pass, since the grid reuses
                        // cell elements while scrolling and a previous row's icon would otherwise
                        // linger.
                        e.CellElement.Image = Resources.HL7icon;
                    }
                    else
                    {
                        e.CellElement.Image = null;
                    }
                }
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Paints the header row a solid TraceBlue to match the grid's border and background.
        /// </summary>
        private void searchResultsGridView_ViewRowFormatting(object sender, RowFormattingEventArgs e)
        {
            if (e.RowElement is GridTableHeaderRowElement)
            {
                e.RowElement.BackColor = Utility.TraceBlue;
                // One colour with the fill turned on gives a flat fill, so BackColor is drawn
                // without a gradient.
                e.RowElement.NumberOfColors = 1;
                e.RowElement.DrawFill = true;
            }
        }
    }
}
