/*
 * Renders an HTML file into a PDF with ABCpdf, adding pages until all of the content is placed.
 * Path and type checks, and the handling of an existing target, run in the same order as in the
 * bitmap converter and throw the same exceptions. The HTML is read as text and passed to the Doc,
 * so the file path itself is not given to the renderer.
 */
namespace LandaRen.Core.Imaging
{
    using System;
    using System.IO;
    using WebSupergoo.ABCpdf10;
    using LandaRen.Core.Imaging.Exceptions;

    /// <summary>
    /// Classes for function using HTML Document.
    /// </summary>
    public static class HtmlDocument
    {
        /// <summary>
        /// <para>Convert HTML Document to PDF.</para>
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

            if (String.Compare(sourcePath, targetPath, true) == 0)
            {
                throw new SourceTargetPathConflictException();
            }

            if (!File.Exists(sourcePath))
            {
                throw new SourceFileNotFoundException();
            }

            String extension = Path.GetExtension(sourcePath).ToUpper();

            // Upper-casing lets ".html" and ".Htm" pass; other extensions such as ".xhtml" are
            // rejected.
            if (extension != ".HTML" && extension != ".HTM")
            {
                throw new InvalidSourceFileTypeException();
            }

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
                String data = File.ReadAllText(sourcePath);

                // AddHtml fills the current page and returns an id that later calls use to
                // continue the same content.
                Int32 id = doc.AddHtml(data);
                // Chainable stays true while content is left over; for HTML three pages long, the
                // first call fills page 1 and the loop runs twice.
                while (doc.Chainable(id))
                {
                    doc.Page = doc.AddPage();
                    // An empty string with the previous id continues the chained content on the
                    // new page.
                    id = doc.AddHtml("", id);
                }
                doc.Save(targetPath);
                doc.Clear();
            }

            // Success is judged by whether the target file now exists.
            return File.Exists(targetPath);
        }
    }
}
