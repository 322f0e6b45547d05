using System;
using System.Xml;

namespace SolreTra.Garvevex.DataAccess.DataTypes.SimpleDataTypes
{
    /// <summary>
    /// The base class for model objects that wrap an XML node. Each subclass defines its own
    /// equality and hash.
    /// </summary>
    public abstract class XmlDataType<T> : IEquatable<T>
    {
        // Contains reference to the XmlNode object.
        protected readonly XmlNode node;

        protected XmlDataType(XmlNode node)
        {
            this.node = node;
        }

        public XmlNode Node
        {
            get { return this.node; }
        }

        public abstract bool Equals(T other);
       
        /// <summary>
        /// Determines whether the specified <see cref="T:System.Object"/> is equal to the current <see cref="T:System.Object"/>.
        /// </summary>
        /// <param name="obj">The <see cref="T:System.Object"/> to compare with the current <see cref="T:System.Object"/>.</param>
        /// <returns>
        /// true if the specified <see cref="T:System.Object"/> is equal to the current <see cref="T:System.Object"/>; otherwise, false.
        /// </returns>
        public override bool Equals(object obj)
        {
            if (ReferenceEquals(this, obj))
            {
                return true;
            }

            if (obj == null)
            {
                return false;
            }

            // Cast to T and forward to IEquatable<T> implementation.
            return obj is T && this.Equals((T)obj);
        }
       
        public abstract override int GetHashCode();

        public override string ToString()
        {
            return this.node.OuterXml;
        }
    }
}
