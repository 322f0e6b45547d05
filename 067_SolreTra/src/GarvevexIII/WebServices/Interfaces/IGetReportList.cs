using System;
using System.ComponentModel;
using System.Xml.Serialization;
using SolreTra.GarvevexIII.CoreXmlDatatypes;

namespace SolreTra.GarvevexIII.WebServices.Interfaces
{
    /// <summary>
    /// Attributes that equal their DefaultValue are not written. A reader then falls back to the
    /// initializers: index 0, Alarm, 10 records.
    /// </summary>
    public class ReportInput
    {
        /// <summary>
        /// The key to start at in the report for this request
        /// </summary>
        [XmlAttribute]
        [DefaultValue(0)]
        public int StartKey;

        /// <summary>
        /// Whether the given StartKey is to be assumed as an index(false) or a dictionary key(true)
        /// </summary>
        [XmlAttribute]
        [DefaultValue(false)]
        public bool UseDictionary;

        /// <summary>
        /// The type of the report to being requested
        /// </summary>
        [XmlAttribute]
        [DefaultValue(ReportType.Alarm)]
        public ReportType Type = ReportType.Alarm;  
        
        /// <summary>
        /// The maximum number of records to send with the reply.
        /// </summary>
        [XmlAttribute]
        [DefaultValue(10)]
        public int MaxCount = 10;
    }

    /// <summary>
    /// The report table is written in the Core namespace. The other fields use the enclosing
    /// namespace under their own field names.
    /// </summary>
    public class ReportOutput
    {
        /// <summary>
        /// Has no XML attribute, so it is written as an element named "throttle".
        /// </summary>
        public ThrottleStatus throttle;

        /// <remarks/>
        [XmlElement("table", Namespace="http://solretra.com/GarvevexIII/2002/3/Core")]
        public Table report;

        /// <remarks/>
        public int stopKey;
    }
}
