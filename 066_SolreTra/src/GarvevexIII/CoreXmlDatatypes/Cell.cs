namespace SolreTra.GarvevexIII.CoreXmlDatatypes {
    using System.ComponentModel;
    using System.Xml.Serialization;

    using SolreTra.Garvevex;

    /// <summary>
    /// A Cell represents a single parameter of dynamic data carried by a Row.
    /// </summary>
    public class Cell {
        /// <summary>
        /// Reports that an error occurred, either while processing the row for this cell, or while retrieving a particular item of the cell.
        /// 
        /// The AccessDenied message should be returned as "Attribute unavailable".
        /// </summary>
        [XmlElement("error", typeof(error))]
        [XmlElement("data", typeof(data))]
        public object DataOrError;

        /// <summary>
        /// Uniquely identifies the cell within the row. This allows the Cells of a Row to be returned to the consuming application in a non-sequential order.
        /// </summary>
        [XmlAttribute("id")]
        public ulong Id;

        /// <summary>
        /// XmlSerializer writes the id attribute only when this is true, so setting Id alone leaves
        /// it out of the output.
        /// </summary>
        [XmlIgnore]
        public bool IdSpecified;

        /// <summary>
        /// Indicates whether the cell is commandable.
        /// </summary>
        [XmlAttribute("cmd")]
        [DefaultValue(false)]
        public bool IsCommandable;

        /// <summary>
        /// Indicates whether the cell is writable.
        /// </summary>
        [XmlAttribute("w")]
        [DefaultValue(false)]
        public bool IsWritable;

        /// <summary>
        /// Indicates whether the cell has been changed since the last notification sent.
        /// </summary>
        [XmlAttribute("dirty")]
        [DefaultValue(false)]
        public bool IsDirty;

        /// <summary>
        /// No parameter constructor required for serialization.
        /// </summary>
        public Cell() { }

        /// <summary>
        /// Create a <see cref="Cell">Cell</see> with the specified data.
        /// </summary>
        /// <param name="dataValue">Data value to create a Cell from.</param>
        public Cell(data dataValue) {
            // Leaves IdSpecified false, so Id is not written until the caller sets both fields.
            this.DataOrError = dataValue;
        }
    }
}
