// Stand-in for the Scripting Runtime (Interop.scrrun): FileSystemObject.OpenTextFile over FileStream. A file
// that another open stream holds raises error 70 (permission denied), a missing one error 53, as the callers
// expect.
using System;
using System.IO;
using Microsoft.VisualBasic;

namespace Interop.scrrun
{
    public enum IOMode
    {
        ForReading = 1,
        ForWriting = 2,
        ForAppending = 8,
    }

    public class FileSystemObject
    {
        public TextStream OpenTextFile(string FileName, IOMode IOMode = IOMode.ForReading, bool Create = false)
        {
            // Writing opens without truncating, unlike the Scripting Runtime, whose ForWriting
            // replaces the file's contents; TextStream here can only be closed.
            FileMode mode = Create ? FileMode.OpenOrCreate : FileMode.Open;
            if (!Create && !File.Exists(FileName)) Information.Err().Raise(53, "scrrun", "File not found");
            FileAccess access = IOMode == IOMode.ForReading ? FileAccess.Read : FileAccess.Write;
            try
            {
                var stream = new FileStream(FileName, mode, access, access == FileAccess.Read ? FileShare.ReadWrite : FileShare.Read);
                if (IOMode == IOMode.ForAppending) stream.Seek(0, SeekOrigin.End);
                return new TextStream(stream);
            }
            catch (Exception ex) when (ex is IOException || ex is UnauthorizedAccessException)
            {
                Information.Err().Raise(70, "scrrun", "Permission denied");
                throw;
            }
        }
    }

    public class TextStream
    {
        private readonly FileStream stream_;

        internal TextStream(FileStream stream)
        {
            stream_ = stream;
        }

        public void Close()
        {
            stream_.Dispose();
        }
    }
}
