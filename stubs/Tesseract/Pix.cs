// Stand-in for Tesseract.Pix: an image read from a file or from bytes; bytes are written to a
// temporary file for the tesseract program and removed on Dispose.
using System;
using System.IO;

namespace Tesseract
{
    public class Pix : IDisposable
    {
        private readonly bool _temporary;

        private Pix(string filePath, bool temporary)
        {
            FilePath = filePath;
            _temporary = temporary;
        }

        internal string FilePath { get; }

        public static Pix LoadFromFile(string filename)
        {
            if (!File.Exists(filename)) throw new IOException("Image file not found: " + filename);
            return new Pix(filename, false);
        }

        public static Pix LoadFromMemory(byte[] bytes)
        {
            if (bytes == null || bytes.Length == 0) throw new IOException("No image data.");
            string path = Path.GetTempFileName();
            File.WriteAllBytes(path, bytes);
            return new Pix(path, true);
        }

        public void Dispose()
        {
            if (_temporary) try { File.Delete(FilePath); } catch (IOException) { }
        }
    }
}
