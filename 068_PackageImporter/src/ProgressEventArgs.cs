using System;

namespace PackageImporter
{
    /// <summary>
    /// Provides data for progress update events. The progress value ranges from 0 to 100.
    /// </summary>
    [Serializable()]
    public class ProgressEventArgs : EventArgs
    {
        private int progress;

        /// <summary>
        /// Initializes a new instance of this event argument class with the specified progress value.
        /// </summary>
        public ProgressEventArgs(int progress)
        {
            // Stored as given with no range check, so callers must keep it within 0 to 100
            // themselves.
            this.progress = progress;
        }


        /// <summary>
        /// Gets the progress update value. The value indicates the percentage progress and ranges from 0 to 100.
        /// </summary>
        public int Progress
        {
            get
            {
                return this.progress;
            }
        }
    }
}
