using System.Web;
using System.Resources;
using System.Data.SqlClient;
using System.Data.OleDb;
using System.Drawing.Imaging;

namespace LandaRen.Core.Imaging
{
    /// <summary>
    /// Page counting for scanned TIFF and PDF documents. The TIFF helpers report failure as 0,
    /// while the PDF helper lets failures reach the caller.
    /// </summary>
    public static class Utilities
    {

        /// <summary>
        /// Get the number of pages in the given TIFF file.
        /// </summary>
        /// <param name="tiffPath">The Full Path and Filename of the TIFf File whose pages are to be counted.</param>
        /// <returns>Number of pages in the given TIFF file</returns>
        public static int GetTIFFPageCount(string tiffPath)
        {
            FrameDimension objDimension;

            int pageCount = 0;

            try
            {
                // The using block disposes the image, which releases the file handle that
                // Image.FromFile keeps open for the image's whole lifetime.
                using (System.Drawing.Image objImage = System.Drawing.Image.FromFile(tiffPath))
                {
                    // Only the first frame dimension is counted, which for a multipage TIFF is the
                    // page dimension.
                    objDimension = new FrameDimension(objImage.FrameDimensionsList[0]);
                    pageCount = objImage.GetFrameCount(objDimension);
                }
            }
            catch
            {
                // Any failure, such as a missing file, an unreadable image or no frame dimensions,
                // comes back as 0 pages, so callers cannot tell it apart from an empty document.
                pageCount = 0;
            }

            return pageCount;
        }

        /// <summary>
        /// Get the number of pages in the given TIFF file.
        /// </summary>
        /// <param name="tiffImage">the TIFf image object whose pages are to be counted.</param>
        /// <returns>Number of pages in the given TIFF object</returns>
        public static int GetTIFFPageCount(System.Drawing.Image tiffImage)
        {
            // The caller owns this image and must dispose it; this overload never disposes it.
            FrameDimension objDimension;

            int pageCount = 0;

            try
            {
                objDimension = new FrameDimension(tiffImage.FrameDimensionsList[0]);
                pageCount = tiffImage.GetFrameCount(objDimension);
            }
            catch
            {
                // Like the path overload, every failure is reported as 0 pages rather than thrown.
                pageCount = 0;
            }

            return pageCount;
        }


        /// <summary>
        /// Get the number of pages in the given PDF file.
        /// </summary>
        /// <param name="pdfPath">The Full Path and Filename of the PDF File whose pages are to be counted.</param>
        /// <returns>Number of pages in the given PDF file</returns>
        public static int GetPDFPageCount(string pdfPath)
        {
            int pageCount = 0;

            try
            {
                // The ABCpdf document is disposed at the end of the block even when Read throws.
                using (WebSupergoo.ABCpdf10.Doc objPDF = new WebSupergoo.ABCpdf10.Doc())
                {
                    objPDF.Read(pdfPath);
                    // The count is read before Clear, which empties the document.
                    pageCount = objPDF.PageCount;
                    objPDF.Clear();
                }
            }
            catch
            {
                //We can not continue, something wrong happend
                throw;
            }

            return pageCount;
        }
    }
}
