/*
 * Turns one JPG, BMP or PNG image into a single-page PDF with ABCpdf's Doc and XImage. It first
 * checks both paths in a fixed order, and each failed check throws its own exception, so the first
 * problem found decides what the caller sees. An existing target is deleted or rejected before any
 * drawing starts.
 */
namespace LandaRen.Core.Imaging
{
    using System;
    using System.IO;
    using WebSupergoo.ABCpdf10;
    using LandaRen.Core.Imaging.Exceptions;

    /// <summary>
    /// Class for providing functions using bitmap files.
    /// </summary>
    public static class BitmapDocument
    {
        /// <summary>
        /// <para>Convert bitmap file to pdf file. </para>
        /// </summary>
        public static Boolean ToPDF(String sourcePath, String targetPath, Boolean replaceTarget = true)
        {
            if (sourcePath.Length == 0)
            {
                throw new InvalidSourceFilePathException();
            }

            if (targetPath.Length == 0)
            {
                throw new InvalidTargetFilePathException();
            }

            // The comparison ignores case, so "A.png" and "a.PNG" count as a conflict, but it
            // compares only the strings, not resolved paths.
            if (String.Compare(sourcePath, targetPath, true) == 0)
            {
                throw new SourceTargetPathConflictException();
            }

            if (!File.Exists(sourcePath))
            {
                throw new SourceFileNotFoundException();
            }

            // Upper-casing lets ".jpg" and ".Jpg" both pass; ".jpeg" is rejected.
            String extension = Path.GetExtension(sourcePath).ToUpper();

            if (extension != ".JPG" && extension != ".BMP" && extension != ".PNG")
            {
                throw new InvalidSourceFileTypeException();
            }

            // Only the ending "pdf" is tested, with no dot required.
            if (!targetPath.EndsWith("pdf", StringComparison.OrdinalIgnoreCase))
            {
                throw new InvalidTargetFileTypeException();
            }

            if (File.Exists(targetPath))
            {
                if (replaceTarget)
                {
                    try
                    {
                        // Any failure to delete, whatever its cause, is reported as
                        // TargetFileAccessDeniedException.
                        File.Delete(targetPath);
                    }
                    catch
                    {
                        throw new TargetFileAccessDeniedException();
                    }
                }
                else
                {
                    throw new TargetFileExistsException();
                }
            }

            using (Doc doc = new Doc())
            {
                using (XImage img = new XImage())
                {
                    img.SetFile(sourcePath);
                    // Selects the first frame of the image.
                    img.Frame = 1;

                    // The page takes the image's bounding box, so the page is the image's size,
                    // and Rect matches it so the image fills the page.
                    doc.MediaBox.String = img.BoundingBox.String;
                    doc.Rect.String = doc.MediaBox.String;
                    doc.AddImageObject(img, false);

                    doc.Save(targetPath);

                    doc.Clear();
                    img.Clear();
                }
            }

            // The result comes from checking the file on disk, not from Save.
            return File.Exists(targetPath);
        }
    }
}
