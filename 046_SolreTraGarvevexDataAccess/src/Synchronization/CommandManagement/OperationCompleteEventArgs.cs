namespace SolreTra.Garvevex.DataAccess.Synchronization.CommandManagement
{
    using System;
    using SolreTra.Garvevex.DataAccess.DataSourceAddressResolution;

    /// <summary>
    /// This class is used by the Synch Agent to fire an event to the subscriber to indicate
    /// that the Command Manager has completed processing the given Command.
    /// </summary>
    [Serializable()]
    public class OperationCompleteEventArgs : EventArgs
    {
        private readonly Command[] activeCommands;
        private DataReference reference;

        /// <summary>
        /// Initializes a new instance of the OperationCompleteEventArgs class.
        /// </summary>
        /// <param name="commands">Collection of commands.</param>
        internal OperationCompleteEventArgs(Command[] commands)
        {
            // The array is stored as given, not copied, so later changes to it by the caller show
            // through ActiveCommands.
            this.activeCommands = commands;
        }

        /// <summary>
        /// An instance of OperationCompleteEventArgs class.
        /// </summary>
        /// <param name="reference">An instance of DataReference class.</param>
        internal OperationCompleteEventArgs(DataReference reference)
        {
            // This constructor leaves ActiveCommands null; subscribers must check which of the two
            // values was set.
            this.Reference = reference;
        }

        /// <summary>
        /// Gets the active command.
        /// </summary>
        /// <value>The active commands.</value>
        internal Command[] ActiveCommands
        {
            get { return this.activeCommands; }
        }

        /// <summary> 
        /// Gets or sets the data reference. 
        /// </summary> 
        /// <value>The data reference.</value> 
        internal DataReference Reference
        {
            get { return this.reference; }
            set { this.reference = value; }
        }
    }
}
