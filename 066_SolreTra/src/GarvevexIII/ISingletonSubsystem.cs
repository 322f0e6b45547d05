namespace SolreTra.GarvevexIII
{
    /// <summary>
    /// A subsystem that can be started and stopped.
    /// </summary>
    public interface ISingletonSubsystem
    {
        /// <summary>
        /// Starts the subsystem.
        /// </summary>
        void Start();

        /// <summary>
        /// Stops the subsystem.
        /// </summary>
        void Stop();

        /// <summary>
        /// Gets a value indicating whether the subsystem is started.
        /// </summary>
        bool IsStarted { get; }
    }
}
