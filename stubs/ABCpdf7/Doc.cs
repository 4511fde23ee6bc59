// Stand-in for WebSupergoo.ABCpdf7.Doc (ABCpdf 7, a PDF component that no registry serves). Only what the
// callers use: read a PDF file and tell its page count, counted from the file's page objects.
using System;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;

namespace WebSupergoo.ABCpdf7
{
    public class Doc : IDisposable
    {
        private static readonly Regex PageObject = new Regex(@"/Type\s*/Page(?![A-Za-z])");

        public int PageCount { get; private set; }

        public void Read(string path)
        {
            string text = Encoding.GetEncoding("ISO-8859-1").GetString(File.ReadAllBytes(path));
            if (!text.StartsWith("%PDF-"))
                throw new InvalidDataException("Not a PDF file: " + path);
            PageCount = PageObject.Matches(text).Count;
        }

        public void Clear()
        {
            PageCount = 0;
        }

        public void Dispose()
        {
            Clear();
        }
    }
}
