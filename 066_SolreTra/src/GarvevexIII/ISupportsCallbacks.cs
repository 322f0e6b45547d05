namespace SolreTra.GarvevexIII
{
    /// <summary>
    /// Registration of the event, audit, sample and persistence callbacks.
    /// </summary>
    public interface ISupportsCallbacks
    {
        /// <summary>
        /// Each Register call supplies a delegate that native code invokes later; the registrar has
        /// to keep it referenced until the matching Deregister, or it may be collected while native
        /// code still holds it.
        /// </summary>
        void RegisterCreateEvent(pEventFunction callback);
        void DeregisterCreateEvent();
        void RegisterCreateBacnetEvent(pBacnetEventFunction callback);
        void DeregisterCreateBacnetEvent();
        void RegisterAckEvent(pEventAckFunction callback);
        void DeregisterAckEvent();
        void RegisterCreateAudit(pAuditFunction callback);
        void DeregisterCreateAudit();
        void RegisterTransferSamples(pTransSamplesFunction callback);
        void DeregisterTransferSamples();
        /// <summary>
        /// Persist callbacks take no arguments; they only signal that pending audits or events
        /// should be written out.
        /// </summary>
        void RegisterPersistAudits(pPersistAudits callback);
        void DeregisterPersistAudits();
        void RegisterPersistEvents(pPersistEvents callback);
        void DeregisterPersistEvents();
    }

    /// <summary>
    /// An object that can persist its state.
    /// </summary>
    public interface ISupportsPersist
    {
        /// <summary>
        /// Persists the state.
        /// </summary>
        void Persist();
    }
}
