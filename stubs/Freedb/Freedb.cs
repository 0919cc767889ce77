// Stand-in for the Freedb library and the freedb server it asks, neither of which can be had here.
// Only what ScannerCD calls. It answers from a local database laid out as freedb's own: a folder
// per category holding one xmcd text file per disc, named by its 8-hex-digit disc id. The database
// folder is the setting FREEDB_DATABASE (an environment variable).
namespace Freedb
{
    using System;
    using System.IO;
    using System.Linq;

    public class CDEntry
    {
        public string Artist { get; set; } = "";

        public string Title { get; set; } = "";

        public string Year { get; set; } = "";

        public string Genre { get; set; } = "";

        public string ExtendedData { get; set; } = "";
    }

    public static class FreedbHelper
    {
        /// <summary>
        /// Looks up a query "discid tracks offset... seconds"; null when no category holds the disc.
        /// </summary>
        public static CDEntry Query(string query)
        {
            string discId = query.Split(' ')[0].ToLowerInvariant();
            string database = Environment.GetEnvironmentVariable("FREEDB_DATABASE") ?? "";
            if (!Directory.Exists(database))
            {
                return null;
            }
            string file = Directory.GetDirectories(database).OrderBy(d => d)
                .Select(category => Path.Combine(category, discId)).FirstOrDefault(File.Exists);
            return file == null ? null : Read(file);
        }

        // An xmcd file holds KEY=value lines; a long value goes on in more lines with the same key.
        private static CDEntry Read(string file)
        {
            var values = File.ReadAllLines(file)
                .Where(line => !line.StartsWith("#") && line.Contains("="))
                .GroupBy(line => line.Substring(0, line.IndexOf('=')).Trim())
                .ToDictionary(g => g.Key, g => string.Concat(g.Select(line => line.Substring(line.IndexOf('=') + 1))));
            Func<string, string> value = key => values.TryGetValue(key, out string text) ? text : "";
            string title = value("DTITLE");
            int slash = title.IndexOf(" / ", StringComparison.Ordinal);
            return new CDEntry
            {
                Artist = (slash < 0 ? title : title.Substring(0, slash)).Trim(),
                Title = (slash < 0 ? title : title.Substring(slash + 3)).Trim(),
                Year = value("DYEAR").Trim(),
                Genre = value("DGENRE").Trim() != "" ? value("DGENRE").Trim() : Path.GetFileName(Path.GetDirectoryName(file)),
                ExtendedData = value("EXTD"),
            };
        }
    }
}
