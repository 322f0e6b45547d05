namespace SolreTra.GarvevexIII
{
    /// <summary>
    /// Registration of the callback used to set firewall rules.
    /// </summary>
    public interface IFirewallSetRuleCallBack
    {
        /// <summary>
        /// Registers the firewall set rule callback.
        /// </summary>
        /// <param name="pWindowsFireWallSetRule">Callback to register</param>
        void RegistryFirewallSetRule(pWindowsFirewallSetRule pWindowsFireWallSetRule);

        /// <summary>
        /// Deregisters the firewall set rule callback.
        /// </summary>
        void DeregisteryFirewallSetRule();
    }
}
