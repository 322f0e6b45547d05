namespace SolreTra.GarvevexIII
{
    /// <summary>
    /// Registration of the registry access callbacks.
    /// </summary>
    public interface IRegistryCallback
    {
        /// <summary>
        /// Registers the registry read, write and delete callbacks.
        /// </summary>
        /// <param name="callbackRead">Read callback</param>
        /// <param name="callbackWrite">Write callback</param>
        /// <param name="callbackDelete">Delete callback</param>
        void RegisterRegistry(pReadRegistry callbackRead, pWriteRegistry callbackWrite, pDeleteRegistry callbackDelete);

        /// <summary>
        /// Deregisters the registry callbacks.
        /// </summary>
        void DeregisterRegistry();
    }
}
