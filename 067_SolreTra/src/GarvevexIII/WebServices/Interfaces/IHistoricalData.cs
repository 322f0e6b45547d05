using System;
using System.ComponentModel;
using System.Xml.Serialization;
using SolreTra.GarvevexIII.CoreXmlDatatypes;

namespace SolreTra.GarvevexIII.WebServices.Interfaces
{
    /// <summary>
    /// Constants used by the HistoricalData Web Service
    /// </summary>
    public class TrendConstants
    {
        /// <summary>
        /// The Maximum Number of Samples to return on a single read..
        /// </summary>
        public static readonly short MaxSamplesToReturn = 2000;
    }

    /// <summary>
    /// Web Service Output that returns samples
    /// </summary>
    [XmlRoot(Namespace = "http://solretra.com/GarvevexIII/WebServices/HistoricalData")]
    public class sampleResult
    {
        /// <summary>
        /// ListOfSamples
        /// </summary>
        [XmlElement("samples")]
        public samples ListOfSamples;

        /// <summary>
        /// Whether the samples are returned with the most recent read first
        /// </summary>
        [XmlElement]
        [DefaultValue(true)]
        public bool mostRecentFirst = true;
    }

    /// <summary>
    /// Web Service Input for reading samples
    /// </summary>
    public class request_info
    {
        /// <summary>
        /// Start Date
        /// </summary>
        [XmlElement]
        public string startDate;

        /// <summary>
        /// End Date
        /// </summary>
        [XmlElement]
        public string endDate;

        /// <summary>
        /// Whether the samples should be counted
        /// </summary>
        [XmlElement]
        [DefaultValue(false)]
        public bool countSamples;

        /// <summary>
        /// Trend Element
        /// </summary>
        [XmlElement("trend", IsNullable = false)]
        public trendElement trend;

        /// <summary>
        /// ReadType
        /// </summary>
        [XmlElement("readtype", IsNullable = false)]
        public short readType;

        /// <summary>
        /// Whether the Trends should be Downloaded
        /// </summary>
        [XmlElement]
        [DefaultValue(true)]
        public bool getHistory = true;

        /// <summary>
        /// Whether the samples are returned with the most recent read first
        /// </summary>
        [XmlElement]
        [DefaultValue(true)]
        public bool mostRecentFirst = true;

        /// <summary>
        /// Used by XmlSerializer. getHistory and mostRecentFirst start true, while countSamples and
        /// readType start false and 0.
        /// </summary>
        public request_info()
        {
        }

        /// <summary>
        /// Constructor
        /// </summary>
        public request_info(DateTime startTime, DateTime endTime, bool countSamples, bool getHistory, bool mostRecentFirst, trendElement trend)
        {
            // Times are converted to UTC and written in the sortable "s" form, with no zone suffix
            // and no fraction. Example: 14:30:15.7 local at UTC+2 becomes T12:30:15. A DateTime of
            // unspecified kind is treated as local. readType stays 0.
            startDate = startTime.ToUniversalTime().ToString("s");
            endDate = endTime.ToUniversalTime().ToString("s");
            this.countSamples = countSamples;
            this.getHistory = getHistory;
            this.mostRecentFirst = mostRecentFirst;
            this.trend = trend;
        }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="parameters"></param>
        public request_info(System.Xml.XmlNode parameters)
        {
            // The node is imported into a private document, so XPath runs on a copy and the
            // caller's node is left unchanged.
            System.Xml.XmlDocument doc = new System.Xml.XmlDocument();
            doc.AppendChild(doc.ImportNode(parameters, true));
            System.Xml.XmlNamespaceManager nsMgr = new System.Xml.XmlNamespaceManager(doc.NameTable);

            // The prefix is bound to the root node's namespace. Every lookup below matches only
            // elements in that same namespace.
            nsMgr.AddNamespace("jalberio", doc.FirstChild.NamespaceURI);

            // "//" searches the whole subtree and takes the first match in document order.
            System.Xml.XmlNode fqr = doc.SelectSingleNode("//jalberio:fully_qualified_item_reference",nsMgr);
            if (fqr != null)
            {
                // Support for old syntax of specified full qualified reference
                if (trend == null) {
                    // The old flat elements fill a new trendElement.
                    // fully_qualified_attribute_reference is never set on this path.
                    trend = new trendElement();
                }
                trend.fully_qualified_item_reference = fqr.InnerText;

                System.Xml.XmlNode agg = doc.SelectSingleNode("//jalberio:aggregate_function", nsMgr);
                if (agg != null)
                {
                    trend.aggregate_function = agg.InnerText;
                }

                System.Xml.XmlNode interval = doc.SelectSingleNode("//jalberio:aggregate_interval", nsMgr);
                if (interval != null)
                {
                    // Parsed as Int16 and then widened to int. Text outside -32768..32767 throws
                    // OverflowException, and non-numeric text throws FormatException.
                    trend.aggregate_interval = Convert.ToInt16(interval.InnerText);
                }
            }

            System.Xml.XmlNode startTime = doc.SelectSingleNode("//jalberio:startDate", nsMgr);
            if (startTime != null)
            {
                // The text is taken as given and not converted to UTC, unlike in the DateTime
                // constructor.
                startDate = startTime.InnerText;
            }

            System.Xml.XmlNode endTime = doc.SelectSingleNode("//jalberio:endDate", nsMgr);
            if (endTime != null)
            {
                endDate = endTime.InnerText;
            }

            System.Xml.XmlNode count = doc.SelectSingleNode("//jalberio:countSamples", nsMgr);
            if (count != null)
            {
                // Accepts only "true" or "false" in any letter case. "1" or "0" throws
                // FormatException.
                countSamples = Convert.ToBoolean(count.InnerText);
            }

            System.Xml.XmlNode hist = doc.SelectSingleNode("//jalberio:getHistory", nsMgr);
            if (hist != null)
            {
                // A missing element leaves getHistory at its initializer, true.
                getHistory = Convert.ToBoolean(hist.InnerText);
            }

            System.Xml.XmlNode most = doc.SelectSingleNode("//jalberio:mostRecentFirst", nsMgr);
            if (most != null)
            {
                // A missing element leaves mostRecentFirst true.
                mostRecentFirst = Convert.ToBoolean(most.InnerText);
            }

            // The name is lower case to match the field's XmlElement("readtype").
            System.Xml.XmlNode readType2 = doc.SelectSingleNode("//jalberio:readtype", nsMgr);
            if (readType2 != null)
            {
                // Parsed with the same Int16 range rule as aggregate_interval.
                readType = Convert.ToInt16(readType2.InnerText);
            }
        }
    }

    /// <summary>
    /// Web Service Input that defines the samples be read
    /// </summary>
    public class sampleRequest
    {
        /// <remarks/>
        [XmlElement("parameters", IsNullable = false)]
        public request_info parameters;
    }

    /// <summary>
    /// Indicates the point that the samples are to be returned for
    /// </summary>
    public class trendElement
    {
        /// <remarks/>
        [XmlElement]
        public string fully_qualified_item_reference;

        /// <remarks/>
        [XmlElement]
        public string fully_qualified_attribute_reference;

        /// <remarks/>
        [XmlElement]
        public string aggregate_function;

        /// <remarks/>
        [XmlElement]
        public int aggregate_interval;

        /// <summary>
        /// Required by XmlSerializer when it reads a trend element.
        /// </summary>
        public trendElement()
        {
        }
        
        public trendElement(string fqrItemRef, string fqrAttrRef, string aggFunc, int aggInterval)
        {
            this.fully_qualified_item_reference = fqrItemRef;
            this.fully_qualified_attribute_reference = fqrAttrRef;
            this.aggregate_function = aggFunc;
            // Stored as a full int. The XML constructor of request_info only ever supplies values
            // in the Int16 range.
            this.aggregate_interval = aggInterval;
        }
    }
}
