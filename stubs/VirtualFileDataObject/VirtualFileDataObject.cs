// Stand-in for the third-party VirtualFileDataObject (drag and drop / clipboard of files that exist
// only in memory, here zip entries of ctlFiles). Plainest working form: the contents are written to
// a temporary folder and offered as an ordinary file drop list, which every drop target accepts.
using System;
using System.Collections.Specialized;
using System.IO;
using System.Windows.Forms;

namespace VirtualFileDataObject
{
    public class VirtualFileDataObject : DataObject
    {
        public class FileDescriptor
        {
            public string Name { get; set; }
            public long? Length { get; set; }
            public DateTime? ChangeTimeUtc { get; set; }
            public Stream StreamContents { get; set; }
        }

        /// <summary>Writes each descriptor's stream under its name into a new temporary folder and offers the files.</summary>
        public void SetData(FileDescriptor[] fileDescriptors)
        {
            string dir = Path.Combine(Path.GetTempPath(), "VirtualFileDataObject", Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            var files = new StringCollection();
            foreach (FileDescriptor fd in fileDescriptors)
            {
                string file = Path.Combine(dir, Path.GetFileName(fd.Name));
                using (FileStream fs = File.Create(file))
                {
                    if (fd.StreamContents.CanSeek) fd.StreamContents.Position = 0;
                    fd.StreamContents.CopyTo(fs);
                }
                if (fd.ChangeTimeUtc.HasValue) File.SetLastWriteTimeUtc(file, fd.ChangeTimeUtc.Value);
                files.Add(file);
            }
            SetFileDropList(files);
        }
    }
}
