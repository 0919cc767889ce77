/*
 * Runs ScannerCD end to end against files on disk: each test builds a fresh temp folder holding a
 * toc folder and a freedb database with one "rock" category, and points CDROM_TOC_FOLDER and
 * FREEDB_DATABASE at them. A test writes a drive's TOC file and, if needed, a disc file, then
 * scans and waits for ResponseReady before checking the five n-fields.
 */
namespace DrareLinTests
{
    using System;
    using System.IO;
    using System.Threading;
    using DrareLin;
    using Xunit;

    public class ScannerCDTests : IDisposable
    {
        /// <summary>
        /// A GUID-named folder per test instance keeps runs apart; Dispose deletes it with all its
        /// contents.
        /// </summary>
        private readonly string folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));

        public ScannerCDTests()
        {
            Directory.CreateDirectory(Path.Combine(this.folder, "toc"));
            Directory.CreateDirectory(Path.Combine(this.folder, "freedb", "rock"));
            Environment.SetEnvironmentVariable("CDROM_TOC_FOLDER", Path.Combine(this.folder, "toc"));
            Environment.SetEnvironmentVariable("FREEDB_DATABASE", Path.Combine(this.folder, "freedb"));
        }

        public void Dispose()
        {
            Directory.Delete(this.folder, true);
        }

        private static ScannerCD Scan(string driveLetter)
        {
            var scanner = new ScannerCD();
            scanner.ScanDrive(driveLetter);
            // SpinUntil polls ResponseReady for up to 10 seconds, so a scan that never completes
            // fails the test instead of hanging it.
            Assert.True(SpinWait.SpinUntil(() => scanner.ResponseReady, 10000));
            return scanner;
        }

        [Fact]
        public void LooksUpTheDiscInTheDrive()
        {
            // Tracks start at 2 s, 1234 s and 2470 s: digit sums 2 + 10 + 13 = 25 (0x19). The
            // lead-out at 3600 s is 3598 s (0x0e0e) after the first start; 3 tracks: 190e0e03.
            File.WriteAllText(Path.Combine(this.folder, "toc", "D.toc"), "150 92550\n185250\n270000\n");
            // The file name must equal the computed id 190e0e03. Both EXTD lines are joined, and
            // the second one's leading space gives "Recorded live in one take."
            File.WriteAllText(
                Path.Combine(this.folder, "freedb", "rock", "190e0e03"),
                "# xmcd\nDISCID=190e0e03\nDTITLE=The Band / First Album\nDYEAR=1999\nDGENRE=Hard Rock\nTTITLE0=One\nEXTD=Recorded live\nEXTD= in one take.\n");

            ScannerCD scanner = Scan("D");

            Assert.Equal("The Band", scanner.nArtist);
            Assert.Equal("First Album", scanner.nAlbum);
            Assert.Equal("1999", scanner.nYear);
            Assert.Equal("Hard Rock", scanner.nGenre);
            Assert.Equal("Recorded live in one take.", scanner.nExtended);
        }

        [Fact]
        public void UnknownDiscOrEmptyDriveEndsWithEmptyFields()
        {
            File.WriteAllText(Path.Combine(this.folder, "toc", "E.toc"), "150 15000 30000 45000");
            // E has a TOC but no matching disc file, and F has no TOC file at all. Both must still
            // end with every field as an empty string.
            foreach (string driveLetter in new[] { "E", "F" })
            {
                ScannerCD scanner = Scan(driveLetter);
                Assert.Equal(new[] { "", "", "", "", "" }, new[] { scanner.nArtist, scanner.nAlbum, scanner.nYear, scanner.nGenre, scanner.nExtended });
            }
        }
    }
}
