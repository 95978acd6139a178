// Stand-in for the host's zip archive (ESRI.ArcGIS.esriSystem's IZipArchive): creating an
// archive and adding files to it, opening one, listing and extracting its entries, through
// System.IO.Compression. Types are partial so that each part of the stand-in adds the members its
// callers use.
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Linq;

namespace ESRI.ArcGIS.esriSystem
{
    /// <summary>A list of texts read one by one: Next gives null after the last.</summary>
    public partial interface IEnumBSTR
    {
        string Next();
        void Reset();
    }

    public partial class EnumBSTR : IEnumBSTR
    {
        private readonly List<string> _items;
        private int _next;
        internal EnumBSTR(IEnumerable<string> items) { _items = items.ToList(); }
        public string Next() => _next < _items.Count ? _items[_next++] : null;
        public void Reset() => _next = 0;
    }

    public partial interface IZipArchive
    {
        void CreateArchive(string archivePath);
        void OpenArchive(string archivePath);
        void AddFile(string filePath);
        IEnumBSTR GetFileNames();
        void ExtractFile(string fileName, string destinationFolder);
        void CloseArchive();
    }

    public partial class ZipArchiveClass : IZipArchive
    {
        private System.IO.Compression.ZipArchive _zip;

        public void CreateArchive(string archivePath)
        {
            CloseArchive();
            _zip = System.IO.Compression.ZipFile.Open(archivePath, ZipArchiveMode.Create);
        }

        public void OpenArchive(string archivePath)
        {
            CloseArchive();
            _zip = System.IO.Compression.ZipFile.OpenRead(archivePath);
        }

        /// <summary>Adds the file under its own name, at the archive's top.</summary>
        public void AddFile(string filePath) => _zip.CreateEntryFromFile(filePath, Path.GetFileName(filePath));

        public IEnumBSTR GetFileNames() => new EnumBSTR(_zip.Entries.Where(e => e.Name != "").Select(e => e.FullName));

        /// <summary>Writes the entry to the folder, under its name in the archive.</summary>
        public void ExtractFile(string fileName, string destinationFolder)
        {
            var target = Path.Combine(destinationFolder, fileName);
            Directory.CreateDirectory(Path.GetDirectoryName(target));
            _zip.GetEntry(fileName).ExtractToFile(target, true);
        }

        public void CloseArchive()
        {
            _zip?.Dispose();
            _zip = null;
        }
    }

    public partial class ZipArchive : ZipArchiveClass { }
}
