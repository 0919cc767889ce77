/*
 * Part of ScannerCD: the constructor creates a BackgroundWorker, and the property setter attaches
 * its DoWork and RunWorkerCompleted handlers after detaching them from any previous worker, so
 * events follow whichever worker is assigned. Public fields hold string results and two readiness
 * flags for other code to read.
 */
#pragma warning disable 1591

namespace DrareLin
{
    using Freedb;
    using System.ComponentModel;
    using System.Runtime.CompilerServices;

    public partial class ScannerCD
    {
        private BackgroundWorker BackgroundWorker1
        {
            get
            {
                return this._BackgroundWorker1;
            }

            // Synchronized locks the instance, so two concurrent assignments cannot interleave
            // their detach and attach steps.
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                RunWorkerCompletedEventHandler handler = new RunWorkerCompletedEventHandler(this.BackgroundWorker1_RunWorkerCompleted);
                DoWorkEventHandler handler2 = new DoWorkEventHandler(this.BackgroundWorker1_DoWork);
                if (this._BackgroundWorker1 != null)
                {
                    // Removal works with fresh delegate instances because delegates compare equal
                    // by target and method.
                    this._BackgroundWorker1.RunWorkerCompleted -= handler;
                    this._BackgroundWorker1.DoWork -= handler2;
                }
                this._BackgroundWorker1 = value;
                if (this._BackgroundWorker1 != null)
                {
                    this._BackgroundWorker1.RunWorkerCompleted += handler;
                    this._BackgroundWorker1.DoWork += handler2;
                }
            }
        }

        public ScannerCD()
        {
            // Assigning through the property, not the field, is what attaches the handlers.
            this.BackgroundWorker1 = new BackgroundWorker();
        }

        /// <summary>
        /// Sums digits of an integer.
        /// </summary>
        protected static int cddb_sum(int n)
        {
            int num = 0;
            // Zero or negative input returns 0; for 123 the loop adds 3, 2 and 1 to give 6.
            while (n > 0)
            {
                num = checked(num + n % 10);
                n /= 10;
            }
            return num;
        }


        [AccessedThroughProperty("BackgroundWorker1")]
        private BackgroundWorker _BackgroundWorker1;
        public string nArtist;
        public string nAlbum;
        public string nYear;
        public string nGenre;
        public string nExtended;
        public bool ResponseReady;
        public bool CoverPicReady;
        private CDEntry cdEntry;
        private string Czasy;
        private string DriveLetter;
    }
}

#pragma warning restore 1591
