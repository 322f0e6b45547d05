using System;

namespace PackageImporter
{
    /// <summary>
    /// Provides data for exception events.
    /// </summary>
    [Serializable()]
    public class ExceptionEventArgs : EventArgs
    {
        private Exception exception;

        /// <summary>
        /// Initializes a new instance of this event argument class with the specified exception.
        /// </summary>
        public ExceptionEventArgs(Exception exception)
        {
            // Raised from the import thread, so handlers must marshal to the UI thread before
            // touching controls, as Controller does.
            this.exception = exception;
        }


        /// <summary>
        /// Gets the exception value.
        /// </summary>
        public Exception Exception
        {
            get
            {
                return this.exception;
            }
        }
    }
}
