/*
 * Turns a page-range string such as "1-3,5" into the page numbers it names. CleanPageRange first
 * drops every character that is not a digit, comma or hyphen. ParsePageRange then splits on
 * commas, expands each hyphen group into every page between its ends, and keeps positive values in
 * the order found. IsInteger is a separate check for whole-valued doubles.
 */
using System;
using System.Linq;

using System.Collections;

namespace LandaRen.Core.Utilities
{
    public class NumUtil
    {
        public static bool IsInteger(double inValue)
        {
            // True when the value equals its floor: 3.0 and -2.0 pass, 3.5 fails, NaN fails
            // because it never equals itself, and infinity passes.
            if (Math.Floor(inValue) == inValue)
                return true;

            return false;
        }

        public static int[] ParsePageRange(string pageRange)
        {
            // Cleaning first means input like "1 - 3, 5a" is parsed as "1-3,5".
            pageRange = CleanPageRange(pageRange); //ensure no bad chars
            string[] groups = pageRange.Split(','); //split out groups
            ArrayList values = new ArrayList(10);

            try
            {
                for (int i = 0; i < groups.Length; i++)
                {
                    //handle number ranges        
                    if (groups[i].Contains("-"))
                    {
                        // Only the first two parts are used, so "1-2-3" reads as 1 to 2.
                        string[] rangeNumbers = groups[i].Split('-');

                        //get range values
                        if (rangeNumbers.Length > 1)
                        {
                            int start = rangeNumbers[0].ToInt();
                            int end = rangeNumbers[1].ToInt();

                            //ensure order
                            int min = start <= end ? start : end;
                            // Reversed ends are accepted: "4-2" yields 2, 3, 4.
                            int max = end >= start ? end : start;

                            for (int j = min; j <= max; j++)
                            {
                                // Zero and negative pages are dropped. Duplicates are kept, so
                                // "1-3,2" yields 1, 2, 3, 2.
                                if (j > 0)
                                    values.Add(j);
                            }
                        }
                    }
                    else
                    {
                        //if it's not a range, it should be a number
                        int pageNumber = groups[i].ToInt();
                        if (pageNumber > 0)
                            values.Add(pageNumber);
                    }
                }
            }
            catch
            {
                throw;
            }

            // Unboxes the collected objects into a plain int array.
            return (int[])values.ToArray(typeof(int));
        }


        /// <summary>
        /// Filter out unwanted characters
        /// </summary>
        /// <param name="pageRange"></param>
        /// <returns></returns>
        public static string CleanPageRange(string pageRange)
        {
            string retVal = String.Empty;
            string current = string.Empty;
            // pageRange must not be null, since its Length is read. Each single character is
            // tested alone, and a single digit passes IsNumeric.
            for (int i = 0; i < pageRange.Length; i++)
            {
                current = pageRange.Substring(i, 1);
                if (current.IsNumeric())
                {
                    retVal += current;
                }
                else
                {
                    switch (current)
                    {
                        case ",":
                            retVal += current;
                            break;
                        case "-":
                            retVal += current;
                            break;
                        default:
                            break;
                    }
                }
            }
            return retVal;
        }
    }
}
