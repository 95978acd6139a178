// The plug-in's common routines that the triangulation code calls: its log.
using System;
using System.IO;

namespace BriveLia
{
    public static class tCommon
    {
        public delegate bool logDel(ref string extraLine, ref string section, ref bool appendLF);

        /// <summary>The plug-in's log file; the log viewer shows it.</summary>
        public static readonly string LogFile = Path.Combine(
            Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "SelleNex", "SelleNex.log");

        /// <summary>Appends a dated entry under its section to the log (and an empty line when appendLF
        /// is set). False when the log cannot be written.</summary>
        public static bool ET_WriteLogEntry(ref string extraLine, ref string section, ref bool appendLF)
        {
            try
            {
                Directory.CreateDirectory(Path.GetDirectoryName(LogFile));
                File.AppendAllText(LogFile, $"{DateTime.Now:yyyy-MM-dd HH:mm:ss} [{section}] {extraLine}{Environment.NewLine}"
                    + (appendLF ? Environment.NewLine : ""));
                return true;
            }
            catch (Exception e) when (e is IOException || e is UnauthorizedAccessException)
            {
                return false;
            }
        }
    }
}
