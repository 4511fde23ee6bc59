/*
 * Turns multi-page TIFF files into PDFs with ABCpdf, converting either every frame or a chosen
 * list of pages. The all-pages ToPDF reads frames through an XImage. The page-list overloads open
 * the TIFF with GDI+ and pass the Image to the third overload, which pulls each requested frame as
 * a Bitmap through GetTIFFPage and adds it as a PDF page. Each public converter validates paths
 * the same way, deletes or refuses an existing target, and returns whether the target file exists.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using WebSupergoo.ABCpdf10;
using Exceptions = LandaRen.Core.Imaging.Exceptions;

namespace LandaRen.Core.Imaging
{
    public static class TIFFDocument
    {
        /// <summary>
        /// Converts every frame, each on its own page sized to that frame. There is no catch here,
        /// so read and save errors reach the caller directly.
        /// </summary>
        public static bool ToPDF(string sourcePath, string targetPath, bool replaceTarget = true)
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

            if (!sourcePath.EndsWith("TIF", StringComparison.OrdinalIgnoreCase))
            {
                throw new Exceptions.InvalidSourceFileTypeException();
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

            // The frame count comes from a separate utility, and the loop reads exactly that many
            // frames.
            var numPages = Utilities.GetTIFFPageCount(sourcePath);

            using (var doc = new Doc())
            {
                using (var img = new XImage())
                {
                    img.SetFile(sourcePath);

                    for (int page = 1; page <= numPages; page++)
                    {
                        // XImage frames are numbered from 1 here.
                        img.Frame = page;
                        // MediaBox and Rect are taken from the frame, so each page and its drawing
                        // rectangle match that frame's bounding box.
                        doc.MediaBox.String = img.BoundingBox.String;
                        doc.Rect.String = doc.MediaBox.String;

                        // The Doc starts with one page, which frame 1 uses; each later frame gets
                        // a new page.
                        if (page > 1)
                        {
                            doc.Page = doc.AddPage();
                        }

                        doc.AddImageObject(img, false);
                    }

                    img.Clear();
                    doc.Save(targetPath);
                    doc.Clear();
                }
            }

            return File.Exists(targetPath);
        }

        /// <summary>
        /// Opens the TIFF with GDI+ and hands it to the Image overload; the using releases the file
        /// lock that FromFile holds. The target checks are repeated there but pass, because the
        /// target has already been deleted or rejected here.
        /// </summary>
        public static bool ToPDF(string sourcePath, string targetPath, int[] pageList, bool replaceTarget = true)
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

            if (!sourcePath.EndsWith("TIF", StringComparison.OrdinalIgnoreCase))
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
                using (var img = Image.FromFile(sourcePath))
                {
                    return ToPDF(img, targetPath, pageList, replaceTarget);
                }
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// pageList holds 1-based page numbers, converted to 0-based frame indexes for GetTIFFPage:
        /// {2, 1} adds frame 1, then frame 0. Order and duplicates are kept, and no source path
        /// checks apply because the image is already open.
        /// </summary>
        public static bool ToPDF(System.Drawing.Image tiffImage, string targetPath, int[] pageList, bool replaceTarget = true)
        {
            #region  Validation routines

            if (targetPath.Length == 0)
            {
                throw new Exceptions.InvalidTargetFilePathException();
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

            var doc = new WebSupergoo.ABCpdf10.Doc();
            try
            {
                var pageCtr = 0;
                for (var idx = 0; idx < pageList.Count(); idx++)
                {
                    pageCtr++;
                    // The first entry uses the page the new Doc starts with; each later entry adds
                    // a page.
                    if (pageCtr > 1)
                    {
                        int pageID = doc.AddPage();
                        doc.Page = pageID;
                    }

                    // Each Bitmap is a copy of one frame and is disposed once it has been added to
                    // the PDF.
                    using (var bmp = GetTIFFPage(tiffImage, pageList[idx] - 1))
                    {
                        doc.AddImageBitmap(bmp, false);
                    }
                }
                doc.Save(targetPath);
                doc.Clear();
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

            return File.Exists(targetPath);
        }

        /// <summary>
        /// Returns a standalone copy of the 0-based frame, so it stays valid after the using
        /// disposes the source image.
        /// </summary>
        public static System.Drawing.Bitmap GetTIFFPage(string sourceFile, int pageNumber)
        {
            using (var img = Image.FromFile(sourceFile))
            {
                return GetTIFFPage(img, pageNumber);
            }
        }

        /// <summary>
        /// Selects the 0-based frame on imageFile and copies it into a new Bitmap, returning null
        /// when pageNumber is at or past the frame count (for example, 3 on a three-frame TIFF).
        /// imageFile is left on the selected frame afterwards.
        /// </summary>
        public static System.Drawing.Bitmap GetTIFFPage(System.Drawing.Image imageFile, int pageNumber)
        {
            var dimension = new FrameDimension(imageFile.FrameDimensionsList[0]);
            var numPages = imageFile.GetFrameCount(dimension);

            if (pageNumber >= numPages)
            {
                return null;
            }

            imageFile.SelectActiveFrame(dimension, pageNumber);
            return new Bitmap(imageFile);
        }
    }
}
