// Plays the caller of DrareLin: scans drive D, whose disc is the TOC file in Drive/, against the
// one-disc freedb database in Freedb/, both shipped beside this example.
namespace DrareLinExample
{
    using System;
    using System.IO;
    using System.Threading;
    using DrareLin;

    public static class Program
    {
        public static void Main()
        {
            string here = AppDomain.CurrentDomain.BaseDirectory;
            Environment.SetEnvironmentVariable("CDROM_TOC_FOLDER", Path.Combine(here, "Drive"));
            Environment.SetEnvironmentVariable("FREEDB_DATABASE", Path.Combine(here, "Freedb"));

            var scanner = new ScannerCD();
            scanner.ScanDrive("D");
            while (!scanner.ResponseReady)
            {
                Thread.Sleep(50);
            }
            Console.WriteLine("Artist:   " + scanner.nArtist);
            Console.WriteLine("Album:    " + scanner.nAlbum);
            Console.WriteLine("Year:     " + scanner.nYear);
            Console.WriteLine("Genre:    " + scanner.nGenre);
            Console.WriteLine("Extended: " + scanner.nExtended);
        }
    }
}
