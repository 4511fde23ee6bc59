/*
 * Wraps ABCpdf to open PDFs and render their pages as images, and offers static operations that
 * turn a PDF into a fax-style TIFF, copy chosen pages into a new PDF, join PDFs, and rotate every
 * page in place. An instance holds one Doc after Load, plus a lazily filled cache of rendered
 * pages; Dispose releases both. The static file operations share one pattern: validate paths and
 * suffixes, delete or refuse an existing target, do the work in a Doc, then report success as
 * whether the output file exists. ToFaxableTIFF first calls FixRotatedPdf, which bakes each page's
 * /Rotate into its content and boxes through RotateCurrentPage, GetInheritedValue, Transform and
 * TransformPoint.
 */
using System;
using System.Drawing;
using System.IO;
using System.Linq;
using Microsoft.Practices.EnterpriseLibrary.Logging;
using WebSupergoo.ABCpdf10;
using WebSupergoo.ABCpdf10.Objects;
using LandaRen.Core.Utilities;
using Exceptions = LandaRen.Core.Imaging.Exceptions;

namespace LandaRen.Core.Imaging

{
    public class PDFDocument : IDisposable
    {
        /// <summary>
        /// Set once Dispose has run, so a later call releases nothing again.
        /// </summary>
        private bool disposed;
        /// <summary>
        /// Cache of rendered pages indexed from 0 and sized to the page count by Load. Entries stay
        /// null until GetPageAsBitmap renders them, and this instance owns and disposes them.
        /// </summary>
        private Image[] pages;
        /// <summary>
        /// Document read by Load and reused for every render; it keeps whatever rendering settings
        /// each render applies.
        /// </summary>
        private Doc pdfDoc;

        /// <summary>
        /// Returns false on any read failure. The fields are assigned only after the read succeeds,
        /// so a failed Load never leaves a half-set cache.
        /// </summary>
        public bool Load(string sourcePath)
        {
            try
            {
                var doc = new Doc();

                doc.Read(sourcePath);

                var numPages = doc.PageCount;

                pages = new Image[numPages];
                pdfDoc = doc;
            }
            catch
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Takes a 0-based index and passes index + 1, because the static overload uses ABCpdf's
        /// 1-based numbering; GetPageAsBitmap(0) renders page 1. The first call renders and caches
        /// the page, and later calls return the same Image object, so a caller that disposed it
        /// would spoil the cache. Load must have succeeded first, since pages and pdfDoc are only
        /// set there.
        /// </summary>
        public Image GetPageAsBitmap(int page)
        {
            try
            {
                if (pages[page] == null)
                {
                    pages[page] = GetPageAsBitmap(pdfDoc, page + 1);
                }
            }
            catch
            {
                throw;
            }

            return pages[page];
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Releases the cached page images, then the Doc. The empty catch also absorbs the failure
        /// when pages was never set, so Dispose on a never-loaded instance completes without
        /// throwing.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (!disposed)
            {
                try
                {
                    if (pages.Length > 0)
                    {
                        for (int i = 0; i < pages.Length; i++)
                        {
                            if (pages[i] != null)
                            {
                                pages[i].Dispose();
                            }
                        }
                    }
                }
                catch
                {
                }

                if (pdfDoc != null)
                {
                    pdfDoc.Dispose();
                    pdfDoc = null;
                }
            }

            disposed = true;
        }

        /// <summary>
        /// Renders each page as a 1-bit, G4-compressed, fax-resolution frame, all appended into one
        /// TIFF. A null path fails at the first Length check.
        /// </summary>
        public static bool ToFaxableTIFF(string sourcePath, string targetPath, bool replaceTarget = true, string halfTone = "ErrorDiffusion")
        {
            #region  Validation routines

            if (sourcePath.Length == 0)
            {
                throw new Exceptions.InvalidSourceFilePathException();
            }

            if (targetPath.Length == 0)
            {
                throw new Exceptions.InvalidTargetFilePathException();
            }

            // The comparison ignores case, so "A.pdf" and "a.PDF" count as the same file.
            if (String.Compare(sourcePath, targetPath, true) == 0)
            {
                throw new Exceptions.SourceTargetPathConflictException();
            }

            if (!File.Exists(sourcePath))
            {
                throw new Exceptions.SourceFileNotFoundException();
            }

            // Only the suffix is checked, not the content: "scan.pdf" passes, while a ".tiff"
            // target fails the next check.
            if (!sourcePath.EndsWith("PDF", StringComparison.OrdinalIgnoreCase))
            {
                throw new Exceptions.InvalidSourceFileTypeException();
            }

            if (!targetPath.EndsWith("TIF", StringComparison.OrdinalIgnoreCase))
            {
                throw new Exceptions.InvalidTargetFileTypeException();
            }

            // When replaceTarget is set, an existing target is deleted up front, and any delete
            // failure surfaces as TargetFileAccessDeniedException; otherwise the call refuses with
            // TargetFileExistsException.
            if (File.Exists(targetPath))
            {
                if (replaceTarget)
                {
                    try
                    {
                        File.Delete(targetPath);
                    }
                    catch
                    {
                        throw new Exceptions.TargetFileAccessDeniedException();
                    }
                }
                else
                {
                    throw new Exceptions.TargetFileExistsException();
                }
            }

            #endregion

            try
            {
                using (var doc = new Doc())
                {
                    doc.Read(sourcePath);

                    // Must run before rendering: it bakes each page's /Rotate into the content and
                    // page boxes, so the crop box read below already has the displayed
                    // orientation.
                    FixRotatedPdf(doc);
                    var pageCount = doc.PageCount;

                    for (int page = 1; page <= pageCount; page++)
                    {
                        // Each page is rendered from its own crop box, so this must be set after
                        // the page is selected.
                        doc.PageNumber = page;
                        doc.Rect.String = doc.CropBox.String;
                        // Fax resolution is 204 by 196 dots per inch, with one bit per channel in
                        // gray and CCITT G4 compression.
                        doc.Rendering.DotsPerInchX = 204;
                        doc.Rendering.DotsPerInchY = 196;
                        doc.Rendering.SaveCompression = XRendering.Compression.G4;
                        doc.Rendering.BitsPerChannel = 1;
                        doc.Rendering.ColorSpace = XRendering.ColorSpaceType.Gray;
                        doc.SetInfo(0, "renderfaxabletiff", "1");
                        // Page 1 creates the file and every later page is appended to it, so the
                        // result is one multi-page TIFF.
                        doc.Rendering.SaveAppend = !(page == 1);
                        doc.Rendering.DefaultHalftone = halfTone;
                        doc.Rendering.Save(targetPath);
                    }
                }
            }
            catch (Exception)
            {
                throw;
            }

            // Success is judged only by the file existing; exceptions from reading or saving
            // propagate unchanged.
            return File.Exists(targetPath);
        }
        
        /// <summary>
        /// For each page, applies the counter-clockwise turn that matches its clockwise /Rotate (90
        /// uses Degrees270, 270 uses Degrees90). It then sets Rotation to 0 so the page is not
        /// turned a second time. Any other Rotation value is simply reset to 0 with no content
        /// change.
        /// </summary>
        private static void FixRotatedPdf(Doc doc)
        {
            int pageCount = doc.PageCount;

            for (int page = 1; page <= pageCount; page++)
            {
                doc.PageNumber = page;

                var rotate = (doc.ObjectSoup[doc.Page] as Page);
                if (rotate.Rotation == 90)
                {
                    RotateCurrentPage(doc, PageRotation.Degrees270);
                }
                else if (rotate.Rotation == 180)
                {
                    RotateCurrentPage(doc, PageRotation.Degrees180);
                }
                else if (rotate.Rotation == 270)
                {
                    RotateCurrentPage(doc, PageRotation.Degrees90);
                }

                rotate.Rotation = 0;
            }
        }

        /// <summary>
        /// Counter-clockwise angle of the content transform that RotateCurrentPage writes.
        /// </summary>
        private enum PageRotation
        {
            Degrees90,
            Degrees180,
            Degrees270
        }

        /// <summary>
        /// Wraps the current page's existing content in a q ... cm ... Q pair carrying the rotation
        /// matrix, then moves every page box through the same matrix so the boxes frame the turned
        /// content. Width and height come from the current page's MediaBox.
        /// </summary>
        private static void RotateCurrentPage(Doc doc, PageRotation rot)
        {
            var width = doc.MediaBox.Width;
            var height = doc.MediaBox.Height;

            var stream = "";

            // The opening q/cm goes on a new layer behind all existing ones and the closing Q on
            // layer 1 in front, so in the content stream they bracket everything already drawn.
            doc.Layer = doc.LayerCount + 1;

            // Add a ContentStream transform according to required rotation
            switch (rot)
            {
                case PageRotation.Degrees90:

                    // Matrix [0 1 -1 0 h 0] maps (x, y) to (h - y, x); on a 612 x 792 page, the
                    // corner (612, 0) goes to (792, 612).
                    stream = String.Format("0 1 -1 0 {0:0.####} 0", height);
                    break;

                case PageRotation.Degrees180:

                    // Matrix [-1 0 0 -1 w h] maps (x, y) to (w - x, h - y). For a 612 x 792 page
                    // that gives "-1 0 0 -1 612 792".
                    stream = String.Format("-1 0 0 -1 {0:0.####} {1:0.####}", width, height);
                    break;

                case PageRotation.Degrees270:

                    // Matrix [0 -1 1 0 0 w] maps (x, y) to (y, w - x), the clockwise turn used for
                    // /Rotate 90. The format writes at most four decimal places.
                    stream = String.Format("0 -1 1 0 0 {0:0.####}", width);
                    break;
            }

            // q saves the graphics state and cm concatenates the matrix. The Q added on layer 1
            // restores the state, so nothing drawn later on the page inherits the rotation.
            doc.SetInfo(doc.FillRect(), "stream", " q " + stream + " cm ");
            doc.Layer = 1;
            doc.SetInfo(doc.FillRect(), "stream", " Q ");

            // Translate all boundaries based on this matrix
            var xform = new XTransform(stream);

            // All five page boxes are moved using the matrix parsed from the same operator string,
            // so they stay aligned with the turned content.
            var boxNames = new string[] { "/MediaBox:Rect", "/CropBox:Rect", "/BleedBox:Rect", "/TrimBox:Rect", "/ArtBox:Rect" };

            foreach (var name in boxNames)
            {
                // Page boxes are inheritable - so reference may not be found directly on the child

                var rectString = GetInheritedValue(doc, doc.Page, name);
                // A box absent from the page and from all its ancestors is left alone.
                if (String.IsNullOrEmpty(rectString))
                {
                    continue;
                }

                var rect = new XRect(rectString);

                rect = Transform(xform, rect);

                // The transformed box is written directly on the page, so the page no longer
                // relies on an inherited value that other pages may still share.
                doc.SetInfo(doc.Page, name, rect.String);
            }
        }

        /// <summary>
        /// Walks from the object up the /Parent chain and returns the first non-empty value of
        /// name, or an empty string when no ancestor has it. The walk stops at an object with no
        /// parent (GetInfoInt gives 0) or after at most 99 lookups, which also ends a chain whose
        /// parent references loop.
        /// </summary>
        private static string GetInheritedValue(Doc doc, int id, string name)
        {
            // Need to retrieve value from possible chain of ancestors

            var value = "";
            for (var level = 1; level < 100; level++)
            {
                value = doc.GetInfo(id, name);

                if (value.Length > 0)
                {
                    break;
                }

                id = doc.GetInfoInt(id, "/Parent:Ref");
                if (id == 0)
                {
                    break;
                }
            }

            return value;
        }

        /// <summary>
        /// Moves only the lower-left and upper-right corners; for quarter and half turns these land
        /// on opposite corners of the turned box. With Degrees270 on [0 0 612 792], (0, 0) goes to
        /// (0, 612) and (612, 792) goes to (792, 0), giving a box 792 wide and 612 tall.
        /// </summary>
        private static XRect Transform(XTransform xt, XRect rect)
        {
            var left = rect.Left;
            var right = rect.Right;
            var bottom = rect.Bottom;
            var top = rect.Top;

            TransformPoint(xt, ref left, ref bottom);
            TransformPoint(xt, ref right, ref top);

            rect.SetSides(left, bottom, right, top);

            return rect;
        }

        private static void TransformPoint(XTransform xt, ref double x, ref double y)
        {
            // supplied in normal x,y (not row vector - so no transpose)
            var x2 = x * xt.Elements[0] + y * xt.Elements[2] + xt.Elements[4];
            var y2 = x * xt.Elements[1] + y * xt.Elements[3] + xt.Elements[5];
            x = x2;
            y = y2;
        }

        /// <summary>
        /// Opens the file just for this render, with a 1-based page number, and returns null past
        /// the last page. The returned Image was decoded from a separate memory stream, so it stays
        /// usable after the Doc is disposed.
        /// </summary>
        public static Image GetPageAsBitmap(string sourcePath, int page)
        {
            Image image;

            using (var doc = new Doc())
            {
                doc.Read(sourcePath);
                image = GetPageAsBitmap(doc, page);
                doc.Clear();
            }

            return image;
        }

        /// <summary>
        /// Renders one page at 125 dpi through an in-memory JPEG. Only page &lt;= PageCount is
        /// rendered, so with 1-based ABCpdf numbering everything past the last page gives null.
        /// </summary>
        public static Image GetPageAsBitmap(Doc doc, int page)
        {
            // Not disposed here: GDI+ needs the stream behind Image.FromStream to stay open for
            // the image's lifetime.
            var ms = new MemoryStream();

            // Set before the range check and kept on the Doc, so it also applies to later renders
            // from the same Doc.
            doc.Rendering.DotsPerInch = 125;

            if (page <= doc.PageCount)
            {
                doc.PageNumber = page;
                doc.Rect.String = doc.CropBox.String;
                doc.Rendering.AntiAliasText = true;
                doc.Rendering.AntiAliasImages = true;
                doc.Rendering.DefaultHalftone = "ErrorDiffusion";

                // The file name only selects JPEG as the output format; the bytes go to ms.
                doc.Rendering.Save("renderedPage.jpg", ms);

                return Image.FromStream(ms);
            }
            else
            {
                return null;
            }
        }

        /// <summary>
        /// Builds a new PDF from the 1-based pages in pageList, in list order, copying duplicates
        /// again. For example, {3, 1} from a five-page source gives source page 3, then page 1. An
        /// empty list saves nothing, so the call returns false.
        /// </summary>
        public static bool Parse(string sourcePath, string targetPath, int[] pageList, bool replaceTarget = true)
        {
            #region  Validation routines

            if (sourcePath.Length == 0)
            {
                throw new Exceptions.InvalidSourceFilePathException();
            }

            if (targetPath.Length == 0)
            {
                throw new Exceptions.InvalidTargetFilePathException();
            }

            if (String.Compare(sourcePath, targetPath, true) == 0)
            {
                throw new Exceptions.SourceTargetPathConflictException();
            }

            if (!File.Exists(sourcePath))
            {
                throw new Exceptions.SourceFileNotFoundException();
            }

            if (!sourcePath.EndsWith("PDF", StringComparison.OrdinalIgnoreCase))
            {
                throw new Exceptions.InvalidSourceFileTypeException();
            }

            if (!targetPath.EndsWith("PDF", StringComparison.OrdinalIgnoreCase))
            {
                throw new Exceptions.InvalidTargetFileTypeException();
            }

            if (File.Exists(targetPath))
            {
                if (replaceTarget)
                {
                    try
                    {
                        File.Delete(targetPath);
                    }
                    catch
                    {
                        throw new Exceptions.TargetFileAccessDeniedException();
                    }
                }
                else
                {
                    throw new Exceptions.TargetFileExistsException();
                }
            }

            #endregion

            try
            {
                using (var docSource = new Doc())
                {
                    docSource.Read(sourcePath);

                    var pageCount = docSource.PageCount;

                    using (Doc docTarg = new Doc())
                    {

                        // validate the requested pages
                        for (var idx = 0; idx < pageList.Count(); idx++)
                        {
                            var pageNum = pageList[idx];
                            if (pageNum < 1 || pageNum > pageCount)
                            {
                                throw new Exceptions.InvalidPageRangeException();
                            }
                        }

                        var pageCtr = 0;
                        for (var idx = 0; idx < pageList.Count(); idx++)
                        {
                            var pageNum = pageList[idx];
                            pageCtr++;
                            // The new Doc starts with one page, which takes the first entry; each
                            // later entry gets a freshly added page.
                            if (pageCtr > 1)
                            {
                                int pageID = docTarg.AddPage();
                                docTarg.Page = pageID;
                            }

                            docTarg.AddImageDoc(docSource, pageNum, null);
                            // The target is saved after every page, so each save rewrites the file
                            // and the last save holds all pages.
                            docTarg.Save(targetPath);
                        }
                    }
                }
            }
            catch
            {
                throw;
            }

            return File.Exists(targetPath);
        }

        /// <summary>
        /// Joins the PDFs in fileList, in order, into targetPath: the first file is the base and
        /// each later one is appended after it. A single-entry list gives a copy of that file.
        /// </summary>
        public static bool Append(string[] fileList, string targetPath, bool replaceTarget = true)
        {
            #region  Validation routines

            // An empty list is reported as a missing source.
            if (fileList.Count() == 0)
            {
                throw new Exceptions.SourceFileNotFoundException();
            }

            for (int i = 0; i < fileList.Count(); i++)
            {
                var fileSpec = fileList[i];
                if (!File.Exists(fileSpec))
                {
                    throw new Exceptions.SourceFileNotFoundException();
                }

                if (!fileSpec.EndsWith("pdf", StringComparison.OrdinalIgnoreCase))
                {
                    throw new Exceptions.InvalidSourceFileTypeException();
                }

                // The comparison ignores case, like the other source/target checks.
                if (String.Compare(fileSpec, targetPath, true) == 0)
                {
                    throw new Exceptions.InvalidTargetFilePathException();
                }
            }

            // A null or empty target is only rejected here, after the per-file checks have run.
            if (String.IsNullOrEmpty(targetPath))
            {
                throw new Exceptions.InvalidTargetFilePathException();
            }

            if (!targetPath.EndsWith("pdf", StringComparison.OrdinalIgnoreCase))
            {
                throw new Exceptions.InvalidTargetFileTypeException();
            }

            if (File.Exists(targetPath))
            {
                if (replaceTarget)
                {
                    try
                    {
                        File.Delete(targetPath);
                    }
                    catch
                    {
                        throw new Exceptions.TargetFileAccessDeniedException();
                    }
                }
                else
                {
                    throw new Exceptions.TargetFileExistsException();
                }
            }

            #endregion

            try
            {
                using (var doc = new Doc())
                {
                    var fileSpec = fileList[0];
                    doc.Read(fileSpec);

                    for (int i = 1; i < fileList.Count(); i++)
                    {
                        fileSpec = fileList[i];
                        using (var appendDoc = new Doc())
                        {
                            appendDoc.Read(fileSpec);
                            doc.Append(appendDoc);
                            // Each appended Doc is cleared and disposed inside the loop, so only
                            // one source is held open besides the base.
                            appendDoc.Clear();
                        }
                    }

                    doc.Save(targetPath);
                    doc.Clear();
                }
            }
            catch
            {
                throw;
            }

            return File.Exists(targetPath);
        }

        /// <summary>
        /// Adds rotation to every page's /Rotate and replaces the source file through a temporary
        /// copy. Accepted values run from 1 to 360 inclusive.
        /// </summary>
        public static bool Rotate(string sourcePath, double rotation)
        {
            #region  Validation routines

            if (rotation < 1 || rotation > 360)
            {
                throw new Exceptions.InvalidRotationException();
            }

            if (sourcePath.Length == 0)
            {
                throw new Exceptions.InvalidSourceFilePathException();
            }

            if (!File.Exists(sourcePath))
            {
                throw new Exceptions.SourceFileNotFoundException();
            }

            #endregion

            // Drops the last four characters and adds "_temp.pdf", so "scan.pdf" becomes
            // "scan_temp.pdf". A leftover temp file is deleted first.
            var tempFileSpec = sourcePath.Substring(0, sourcePath.Length - 4) + "_temp.pdf";
            if (File.Exists(tempFileSpec))
            {
                File.Delete(tempFileSpec);
            }

            var doc = new Doc();
            double previousRotation = 0;
            try
            {
                doc.Read(sourcePath);

                var pageCount = doc.PageCount;

                for (var page = 1; page <= pageCount; page++)
                {
                    doc.PageNumber = page;
                    previousRotation = doc.GetInfo(doc.Page, "/Rotate:Num").ToDouble();
                    previousRotation += rotation;
                    // One subtraction is enough while the old value is below 360: 270 + 180 = 450
                    // becomes 90, and 0 + 360 becomes 0.
                    if (previousRotation >= 360)
                    {
                        previousRotation -= 360;
                    }

                    doc.SetInfo(doc.Page, "/Rotate:Num", previousRotation.ToString());
                }

                doc.Save(tempFileSpec);
                doc.Clear();

                // The source is replaced only after the temp file has been written; Delete then
                // Move puts the new file under the original name.
                if (File.Exists(tempFileSpec))
                {
                    File.Delete(sourcePath);
                    File.Move(tempFileSpec, sourcePath);
                }
            }
            catch
            {
                throw;
            }
            finally
            {
                if (doc != null)
                {
                    doc.Dispose();
                }
            }

            return File.Exists(sourcePath);
        }
    }
}
