#pragma warning disable 1591

namespace DrareLin
{
    using CdDrive;
    using Freedb;
    using System.ComponentModel;
    using System.Linq;

    public partial class ScannerCD
    {
        /// <summary>
        /// Looks up the disc in the drive on the worker. The n-fields are filled and ResponseReady
        /// is set when it completes, with empty fields when the drive holds no disc or the database
        /// doesn't know it.
        /// </summary>
        public void ScanDrive(string driveLetter)
        {
            this.DriveLetter = driveLetter;
            this.ResponseReady = false;
            this.BackgroundWorker1.RunWorkerAsync();
        }

        private void BackgroundWorker1_DoWork(object sender, DoWorkEventArgs e)
        {
            this.cdEntry = null;
            // Each track's start frame, then the lead-out; 75 frames make a second.
            int[] frames = CDDrive.ReadToc(this.DriveLetter);
            if (frames == null || frames.Length < 2)
            {
                return;
            }
            int tracks = frames.Length - 1;
            int sum = 0;
            for (int i = 0; i < tracks; i++)
            {
                sum = checked(sum + cddb_sum(frames[i] / 75));
            }
            int seconds = frames[tracks] / 75;
            // The freedb disc id: the digit sum modulo 255, the playing time after the first
            // track's start in seconds, and the track count.
            int discId = (sum % 0xff) << 24 | (seconds - frames[0] / 75) << 8 | tracks;
            this.Czasy = discId.ToString("x8") + " " + tracks + " " + string.Join(" ", frames.Take(tracks)) + " " + seconds;
            this.cdEntry = FreedbHelper.Query(this.Czasy);
        }

        private void BackgroundWorker1_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            CDEntry entry = this.cdEntry ?? new CDEntry();
            this.nArtist = entry.Artist;
            this.nAlbum = entry.Title;
            this.nYear = entry.Year;
            this.nGenre = entry.Genre;
            this.nExtended = entry.ExtendedData;
            this.ResponseReady = true;
        }
    }
}

#pragma warning restore 1591
