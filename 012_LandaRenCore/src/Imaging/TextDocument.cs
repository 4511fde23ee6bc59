/*
 * Converts a .txt file to a PDF by reading the whole file and adding its text to a new ABCpdf Doc,
 * after the same path checks the other converters use. It returns whether the target exists.
 */
using System;
using System.IO;
using WebSupergoo.ABCpdf10;
using Exceptions = LandaRen.Core.Imaging.Exceptions;

namespace LandaRen.Core.Imaging
{
    public static class TextDocument
    {
        public static bool ToPDF(string sourcePath, string targetPath, bool replaceTarget = true) 
        {
            #region  Validation routines

            // Uses IsNullOrWhiteSpace, so null or blank paths give the project exception rather
            // than a null reference failure.
            if (String.IsNullOrWhiteSpace(sourcePath))
            {
                throw new Exceptions.InvalidSourceFilePathException();
            }

            if (String.IsNullOrWhiteSpace(targetPath))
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

            // Exact extension test after upper-casing: "notes.txt" and "NOTES.Txt" pass, while
            // "notes.text" fails.
            if (Path.GetExtension(sourcePath).ToUpper() != ".TXT")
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

            using (var pdf = new Doc())
            {
                // The whole file goes into one AddText call on the Doc's first page. There is no
                // catch, so read or save errors reach the caller.
                var source = File.ReadAllText(sourcePath);
                pdf.AddText(source);
                pdf.Save(targetPath);
                pdf.Clear();
            }

            return File.Exists(targetPath);
        }
    }
}
