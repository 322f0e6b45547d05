using System;
using System.Xml.Serialization;
using System.Diagnostics.CodeAnalysis;

namespace SolreTra.GarvevexIII
{
    /// <summary>
    /// seActionType
    /// </summary>
    [Serializable()]
    [SuppressMessage("Microsoft.Design", "CA1008:EnumsShouldHaveZeroValue", Justification = "Will be addressed in garvevex-harvester-service project.")]
    public enum ActionEnum
    {
        /// <summary>
        /// No action
        /// </summary>
        [System.Xml.Serialization.XmlEnum("none")]
        None,
        /// <summary>
        /// seActionType
        /// </summary>
        [System.Xml.Serialization.XmlEnum("acknowledged")]
        Acknowledged,
        /// <summary>
        /// seActionType
        /// </summary>
        [System.Xml.Serialization.XmlEnum("completed")]
        Completed,
        /// <summary>
        /// seActionType
        /// </summary>
        [System.Xml.Serialization.XmlEnum("discarded")]
        Discarded,
        /// <summary>
        /// seActionType
        /// </summary>
        [System.Xml.Serialization.XmlEnum("snoozed")]
        Snoozed,
    }
}
