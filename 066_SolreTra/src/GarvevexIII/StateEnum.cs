using System;
using System.Xml.Serialization;

namespace SolreTra.GarvevexIII
{
    /// <summary>
    /// State of an item
    /// </summary>
    [Serializable()]
    public enum StateEnum
    {
        /// <summary>
        /// The state is unknown
        /// </summary>
        [System.Xml.Serialization.XmlEnum("unknown")]
        Unknown = 0,
        /// <summary>
        /// Normal state
        /// </summary>
        [System.Xml.Serialization.XmlEnum("normal")]
        Normal = 1,
        /// <summary>
        /// Acknowledged state
        /// </summary>
        [System.Xml.Serialization.XmlEnum("acknowledged")]
        Acknowledged = 2,
        /// <summary>
        /// Discarded state
        /// </summary>
        [System.Xml.Serialization.XmlEnum("discarded")]
        Discarded = 3,
        /// <summary>
        /// Completed state
        /// </summary>
        [System.Xml.Serialization.XmlEnum("completed")]
        Completed = 4,
        /// <summary>
        /// Snoozed state
        /// </summary>
        [System.Xml.Serialization.XmlEnum("snoozed")]
        Snoozed = 5,
    }
}
