// Stand-in for Telerik.Windows.Zip (ZipArchive, ZipArchiveEntry, ZipArchiveMode): only the members SetupHelper calls.
// The work is handed on to System.IO.Compression.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using Compression = System.IO.Compression;

namespace Telerik.Windows.Zip
{
    public enum ZipArchiveMode
    {
        Read,
        Create,
        Update
    }

    public class ZipArchive : IDisposable
    {
        private readonly Compression.ZipArchive _archive;

        public ZipArchive(Stream stream)
            : this(stream, ZipArchiveMode.Read, false, null)
        {
        }

        public ZipArchive(Stream stream, ZipArchiveMode mode, bool leaveOpen, Encoding entryNameEncoding)
        {
            _archive = new Compression.ZipArchive(stream, (Compression.ZipArchiveMode)mode, leaveOpen, entryNameEncoding);
        }

        public IEnumerable<ZipArchiveEntry> Entries
        {
            get { return _archive.Entries.Select(e => new ZipArchiveEntry(e)).ToList(); }
        }

        /// <summary>
        /// Zip entry names use '/' as separator, so Windows paths are stored with forward slashes.
        /// </summary>
        public ZipArchiveEntry CreateEntry(string entryName)
        {
            return new ZipArchiveEntry(_archive.CreateEntry(entryName.Replace('\\', '/')));
        }

        public void Dispose()
        {
            _archive.Dispose();
        }
    }

    public class ZipArchiveEntry : IDisposable
    {
        private readonly Compression.ZipArchiveEntry _entry;
        private Stream _openStream;

        internal ZipArchiveEntry(Compression.ZipArchiveEntry entry)
        {
            _entry = entry;
        }

        public string FullName
        {
            get { return _entry.FullName; }
        }

        /// <summary>
        /// In a read archive the content comes back as a seekable stream, so its Length is known.
        /// In a create archive the write stream stays open until the entry is disposed.
        /// </summary>
        public Stream Open()
        {
            if (_entry.Archive.Mode == Compression.ZipArchiveMode.Read)
            {
                var content = new MemoryStream();
                using (var s = _entry.Open())
                {
                    s.CopyTo(content);
                }
                content.Position = 0;
                return content;
            }
            _openStream = _entry.Open();
            return _openStream;
        }

        public void Dispose()
        {
            _openStream?.Dispose();
            _openStream = null;
        }
    }
}
