using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Threading;
using System.Xml.Serialization;
using SolreTra.Garvevex.DataAccess.DataTypes;

namespace SolreTra.Garvevex.DataAccess.LocalRequests.Compatibility
{
    /// <summary>What a device can tell about itself, wherever it is read from (the device or a CAF).</summary>
    public interface IDataRetrievalStrategy
    {
        IEnumerable<GarvevexBACoid> GetSabDeviceBACoids(ushort macAddress);

        IEnumerable<GarvevexBACoid> GetSabdiBACoids(ushort macAddress);

        IDictionary<Tuple<GarvevexBACoid, ushort>, object> ReadAttrValues(ushort macAddress, IDictionary<GarvevexBACoid, IEnumerable<ushort>> attributes);

        IDictionary<GarvevexBACoid, IEnumerable<GarvevexBACoid>> GetSabDeviceBACoidToChildListBACoids(IDictionary<Tuple<GarvevexBACoid, ushort>, object> propertyData);

        IDictionary<GarvevexBACoid, GarvevexBACoid> GetSabChildListBACoidToJalberioBACoid(ushort macAddress, IDictionary<GarvevexBACoid, IEnumerable<GarvevexBACoid>> sabDeviceBACoidToChildListBACoids);

        ControllerInfo GetControllerInfo(ushort macAddress, ushort routerMacAddress, uint? instance = null);

        ushort GetSabDeviceStatus(ushort macAddress, ushort routerMacAddress);
    }

    /// <summary>Supplies the load rules.</summary>
    public interface ILoadRuleSupplier
    {
        LoadRuleCollection LoadRules();
    }

    /// <summary>One load rule: a product whose application needs at least these ACS/DMCS versions.</summary>
    [Serializable]
    public class LoadRule
    {
        [XmlAttribute("model")]
        public string Model { get; set; }

        [XmlAttribute("minimumAcsVersion")]
        public byte MinimumAcsVersion { get; set; }

        [XmlAttribute("minimumDmcsVersion")]
        public byte MinimumDmcsVersion { get; set; }

        [XmlText]
        public string Message { get; set; }
    }

    /// <summary>The load rules file: &lt;LoadRules&gt;&lt;Rule model=".." .../&gt;...&lt;/LoadRules&gt;.</summary>
    [Serializable]
    [XmlRoot("LoadRules")]
    public class LoadRuleCollection
    {
        [XmlElement("Rule")]
        public List<LoadRule> Rules { get; set; } = new List<LoadRule>();
    }

    /// <summary>
    /// Checks applications against the load rules: a load command (parameters product code, ACS
    /// version, DMCS version) is incompatible when a rule of its product asks for newer versions.
    /// </summary>
    internal class LoadCompatibilityAgent
    {
        private static LoadCompatibilityAgent instance;
        private ILoadRuleSupplier loadRuleSupplier;

        internal static LoadCompatibilityAgent Instance
        {
            get { return LazyInitializer.EnsureInitialized(ref instance, () => new LoadCompatibilityAgent()); }
        }

        internal ILoadRuleSupplier LoadRuleSupplier
        {
            get { return LazyInitializer.EnsureInitialized(ref loadRuleSupplier, () => new ConfigurationLoadRuleSupplier()); }
            set { loadRuleSupplier = value; }
        }

        /// <summary>The incompatibilities found, one note per incompatible command.</summary>
        internal GarvevexListOf GetApplicationIncompatibilities(GarvevexListOf commands)
        {
            var result = new GarvevexListOf();
            List<LoadRule> rules = LoadRuleSupplier.LoadRules().Rules;
            foreach (Command command in commands.OfType<Command>())
            {
                CommandParameter[] p = command.Parameters;
                if (p == null || p.Length < 3)
                    continue;
                string model = Convert.ToString(p[0].Value, CultureInfo.InvariantCulture);
                byte acs = Convert.ToByte(p[1].Value, CultureInfo.InvariantCulture);
                byte dmcs = Convert.ToByte(p[2].Value, CultureInfo.InvariantCulture);
                foreach (LoadRule rule in rules.Where(r => string.Equals(r.Model, model, StringComparison.OrdinalIgnoreCase)))
                {
                    if (acs < rule.MinimumAcsVersion || dmcs < rule.MinimumDmcsVersion)
                        result.Add(rule.Message ?? model);
                }
            }
            return result;
        }
    }
}
