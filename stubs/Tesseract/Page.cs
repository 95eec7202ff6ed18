// Stand-in for Tesseract.Page: the text recognised in one image.
using System;

namespace Tesseract
{
    public class Page : IDisposable
    {
        private readonly string _text;

        internal Page(string text) { _text = text ?? ""; }

        public string GetText() => _text;

        public void Dispose() { }
    }
}
