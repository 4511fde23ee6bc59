/*
 * Builds lists of US states and related codes as rows of a typed States table for callers that
 * need name, abbreviation and a military flag. GetStates and GetDomesticStates each fill a new
 * StatesDataSet by calling AddState once per entry, in a fixed written order. AddState normalises
 * the display name through ProperCase before appending the row. No state is shared between calls,
 * so each call returns a table of its own.
 */
namespace LandaRen.Core.Contact
{
    using System;
    using System.Data;
    using LandaRen.Core.Contact.DataAccess;

    /// <summary>
    /// Has two static methods that generate US States as ADO.NET strong typed tables.
    /// One returns DataTable with all States, territories and military codes
    /// One returns DataTable with only domestic states, without most territories and military codes
    /// </summary>
    public class States
    {
        /// <summary>
        /// Get States
        /// </summary>
        /// <returns></returns>
        public static StatesDataSet.StatesDataTable GetStates()
        {
            // A new dataset is made on every call, so a caller who edits or sorts the returned
            // table does not change what later calls return.
            StatesDataSet ds = new StatesDataSet();

            // Names are written in upper case here and converted by AddState, so the stored Name
            // for this row is "Alabama". Rows keep the order of these calls, so any change to the
            // displayed order is made by moving lines.
            AddState(ds, "ALABAMA", "AL", false);
            AddState(ds, "ALASKA", "AK", false);
            AddState(ds, "AMERICAN SAMOA", "AS", false);
            AddState(ds, "ARIZONA", "AZ", false);
            AddState(ds, "ARKANSAS", "AR", false);
            AddState(ds, "CALIFORNIA", "CA", false);
            AddState(ds, "COLORADO", "CO", false);
            AddState(ds, "CONNECTICUT", "CT", false);
            AddState(ds, "DELAWARE", "DE", false);
            AddState(ds, "DISTRICT OF COLUMBIA", "DC", false);
            AddState(ds, "FEDERATED STATES OF MICRONESIA", "FM", false);
            AddState(ds, "FLORIDA", "FL", false);
            AddState(ds, "GEORGIA", "GA", false);
            AddState(ds, "GUAM", "GU", false);
            AddState(ds, "HAWAII", "HI", false);
            AddState(ds, "IDAHO", "ID", false);
            AddState(ds, "ILLINOIS", "IL", false);
            AddState(ds, "INDIANA", "IN", false);
            AddState(ds, "IOWA", "IA", false);
            AddState(ds, "KANSAS", "KS", false);
            AddState(ds, "KENTUCKY", "KY", false);
            AddState(ds, "LOUISIANA", "LA", false);
            AddState(ds, "MAINE", "ME", false);
            AddState(ds, "MARSHALL ISLANDS", "MH", false);
            AddState(ds, "MARYLAND", "MD", false);
            AddState(ds, "MASSACHUSETTS", "MA", false);
            AddState(ds, "MICHIGAN", "MI", false);
            AddState(ds, "MINNESOTA", "MN", false);
            AddState(ds, "MISSISSIPPI", "MS", false);
            AddState(ds, "MISSOURI", "MO", false);
            AddState(ds, "MONTANA", "MT", false);
            AddState(ds, "NEBRASKA", "NE", false);
            AddState(ds, "NEVADA", "NV", false);
            AddState(ds, "NEW HAMPSHIRE", "NH", false);
            AddState(ds, "NEW JERSEY", "NJ", false);
            AddState(ds, "NEW MEXICO", "NM", false);
            AddState(ds, "NEW YORK", "NY", false);
            AddState(ds, "NORTH CAROLINA", "NC", false);
            AddState(ds, "NORTH DAKOTA", "ND", false);
            AddState(ds, "NORTHERN MARIANA ISLANDS", "MP", false);
            AddState(ds, "OHIO", "OH", false);
            AddState(ds, "OKLAHOMA", "OK", false);
            AddState(ds, "OREGON", "OR", false);
            AddState(ds, "PALAU", "PW", false);
            AddState(ds, "PENNSYLVANIA", "PA", false);
            AddState(ds, "PUERTO RICO", "PR", false);
            AddState(ds, "RHODE ISLAND", "RI", false);
            AddState(ds, "SOUTH CAROLINA", "SC", false);
            AddState(ds, "SOUTH DAKOTA", "SD", false);
            AddState(ds, "TENNESSEE", "TN", false);
            AddState(ds, "TEXAS", "TX", false);
            AddState(ds, "UTAH", "UT", false);
            AddState(ds, "VERMONT", "VT", false);
            AddState(ds, "VIRGIN ISLANDS", "VI", false);
            AddState(ds, "VIRGINIA", "VA", false);
            AddState(ds, "WASHINGTON", "WA", false);
            AddState(ds, "WEST VIRGINIA", "WV", false);
            AddState(ds, "WISCONSIN", "WI", false);
            AddState(ds, "WYOMING", "WY", false);

            // These rows carry IsMilitary true. Several of them share the abbreviation "AE", so in
            // this table only the Name tells those rows apart.
            AddState(ds, "Armed Forces Africa", "AE", true);
            AddState(ds, "Armed Forces Americas", "AA", true);
            AddState(ds, "Armed Forces Canada", "AE", true);
            AddState(ds, "Armed Forces Europe", "AE", true);
            AddState(ds, "Armed Forces Middle East", "AE", true);
            AddState(ds, "Armed Forces Pacific", "AP", true);
        
            // Only the States table is handed back. Its owning dataset can still be reached
            // through the table's DataSet property.
            return ds.States;
        }

        /// <summary>
        /// Get States excluding military codes and most territories
        /// </summary>
        /// <returns></returns>
        public static StatesDataSet.StatesDataTable GetDomesticStates()
        {
            // This list is kept apart from the one in GetStates, so adding or renaming an entry
            // there does not carry over here; each list is edited by hand.
            StatesDataSet ds = new StatesDataSet();

            // Every row in this list passes false, so filtering the result on IsMilitary true
            // yields no rows.
            AddState(ds, "ALABAMA", "AL", false);
            AddState(ds, "ALASKA", "AK", false);
            AddState(ds, "ARIZONA", "AZ", false);
            AddState(ds, "ARKANSAS", "AR", false);
            AddState(ds, "CALIFORNIA", "CA", false);
            AddState(ds, "COLORADO", "CO", false);
            AddState(ds, "CONNECTICUT", "CT", false);
            AddState(ds, "DELAWARE", "DE", false);
            AddState(ds, "DISTRICT OF COLUMBIA", "DC", false);
            AddState(ds, "FLORIDA", "FL", false);
            AddState(ds, "GEORGIA", "GA", false);
            AddState(ds, "HAWAII", "HI", false);
            AddState(ds, "IDAHO", "ID", false);
            AddState(ds, "ILLINOIS", "IL", false);
            AddState(ds, "INDIANA", "IN", false);
            AddState(ds, "IOWA", "IA", false);
            AddState(ds, "KANSAS", "KS", false);
            AddState(ds, "KENTUCKY", "KY", false);
            AddState(ds, "LOUISIANA", "LA", false);
            AddState(ds, "MAINE", "ME", false);
            AddState(ds, "MARYLAND", "MD", false);
            AddState(ds, "MASSACHUSETTS", "MA", false);
            AddState(ds, "MICHIGAN", "MI", false);
            AddState(ds, "MINNESOTA", "MN", false);
            AddState(ds, "MISSISSIPPI", "MS", false);
            AddState(ds, "MISSOURI", "MO", false);
            AddState(ds, "MONTANA", "MT", false);
            AddState(ds, "NEBRASKA", "NE", false);
            AddState(ds, "NEVADA", "NV", false);
            AddState(ds, "NEW HAMPSHIRE", "NH", false);
            AddState(ds, "NEW JERSEY", "NJ", false);
            AddState(ds, "NEW MEXICO", "NM", false);
            AddState(ds, "NEW YORK", "NY", false);
            AddState(ds, "NORTH CAROLINA", "NC", false);
            AddState(ds, "NORTH DAKOTA", "ND", false);
            AddState(ds, "OHIO", "OH", false);
            AddState(ds, "OKLAHOMA", "OK", false);
            AddState(ds, "OREGON", "OR", false);
            AddState(ds, "PENNSYLVANIA", "PA", false);
            AddState(ds, "RHODE ISLAND", "RI", false);
            AddState(ds, "SOUTH CAROLINA", "SC", false);
            AddState(ds, "SOUTH DAKOTA", "SD", false);
            AddState(ds, "TENNESSEE", "TN", false);
            AddState(ds, "TEXAS", "TX", false);
            AddState(ds, "UTAH", "UT", false);
            AddState(ds, "VERMONT", "VT", false);
            AddState(ds, "VIRGIN ISLANDS", "VI", false);
            AddState(ds, "VIRGINIA", "VA", false);
            AddState(ds, "WASHINGTON", "WA", false);
            AddState(ds, "WEST VIRGINIA", "WV", false);
            AddState(ds, "WISCONSIN", "WI", false);
            AddState(ds, "WYOMING", "WY", false);

            return ds.States;
        }

        /// <summary>
        /// The row is created by the typed table so it has that table's columns. It only becomes
        /// part of the table once AddStatesRow is called.
        /// </summary>
        private static void AddState(StatesDataSet ds, string state, string abbreviation, bool isMilitary)
        {
            StatesDataSet.StatesRow state_row = ds.States.NewStatesRow();

            // The abbreviation is stored exactly as passed, with no change of case.
            state_row.Abbreviation = abbreviation;
            // Lowering first is needed because ToTitleCase leaves fully upper-case words
            // unchanged. For example, "NEW YORK" becomes "new york" and then "New York", while
            // "DISTRICT OF COLUMBIA" becomes "District Of Columbia", because short words are
            // capitalised too.
            state_row.Name = ProperCase(state.ToLower());
            state_row.IsMilitary = isMilitary;

            // Adding the row marks it as Added in the table's row state.
            ds.States.AddStatesRow(state_row);
        }

        /// <summary>
        /// Converts the text by the casing rules of the current thread's culture, so both this and
        /// the ToLower call before it can give different letters under other cultures.
        /// </summary>
        private static string ProperCase(string Input)
        {
            //  Uses the TextInfo of the current thread's culture.
            System.Globalization.TextInfo myTI =
                System.Threading.Thread.CurrentThread.CurrentCulture.TextInfo;

            // Each word gets an upper-case first letter and keeps its remaining lower-case
            // letters. Mixed-case input such as "Armed Forces Pacific" comes back in the same form
            // it already has.
            return myTI.ToTitleCase(Input);
        }
    }
}
