// The plug-in's common routines that the triangulation code calls: its log, the version text and the progress scale.
using System;
using System.IO;

namespace BriveLia
{
    public static class tCommon
    {
        /// <summary>The plug-in's log file; the log viewer shows it.</summary>
        public static readonly string LogFile = Path.Combine(
            Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "SelleNex", "SelleNex.log");

        /// <summary>Appends a dated entry under its section to the log (and an empty line when appendLF
        /// is set). False when the log cannot be written.</summary>
        public static bool ET_WriteLogEntry(string extraLine, string section, bool appendLF)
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

        /// <summary>The version text that ends each error entry of the log.</summary>
        public static string ET_GetVerString()
        {
            return " (version " + typeof(tCommon).Assembly.GetName().Version + ")";
        }

        /// <summary>Copies iMax into iNewMax and sets iStep to the power of ten one digit below the leading
        /// digit of iMax (12345 gives 1000); below 100, and for 0, the step is 1.</summary>
        public static void ComputeDecimalScale(ref int iMax, ref int iNewMax, ref int iStep)
        {
            iNewMax = iMax;
            double dTen = Math.Floor(Math.Log10(iMax));
            iStep = dTen > 1 ? (int)Math.Pow(10, dTen - 1) : 1;
        }
    }
}
