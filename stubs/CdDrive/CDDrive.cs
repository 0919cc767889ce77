// Stand-in for the CD drive (a device). The table of contents of the disc in drive X comes from
// the text file X.toc (the letter in upper case) in the folder that the setting CDROM_TOC_FOLDER
// (an environment variable) names: each track's start frame, then the lead-out frame, 75 frames a
// second, separated by white space. No file means no disc in the drive.
namespace CdDrive
{
    using System;
    using System.IO;
    using System.Linq;

    public static class CDDrive
    {
        /// <summary>
        /// The frames of the disc in the drive, each track's start and then the lead-out; null
        /// when there is no disc.
        /// </summary>
        public static int[] ReadToc(string driveLetter)
        {
            string file = Path.Combine(Environment.GetEnvironmentVariable("CDROM_TOC_FOLDER") ?? "", driveLetter.TrimEnd(':', '\\').ToUpperInvariant() + ".toc");
            if (!File.Exists(file))
            {
                return null;
            }
            return File.ReadAllText(file).Split((char[])null, StringSplitOptions.RemoveEmptyEntries).Select(int.Parse).ToArray();
        }
    }
}
