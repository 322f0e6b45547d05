using System;
using SolreTra.Tools.Garvevex.Classes.Elements;

namespace SolreTra.Tools.Garvevex.Objects.PropertyHandlers
{
    /// <summary>
    /// Describes a property handler by type, object id, indexer and nullability. It is used to
    /// score how well a handler fits a property.
    /// </summary>
    public class PropertyHandlerPattern
    {
        #region PROPERTIES

        /// <summary>
        /// Gets property handler class that matches this pattern.
        /// </summary>
        public Type Handler { get; set; }

        /// <summary>
        /// Gets the pattern property type.
        /// </summary>
        public string PropertyType { get; set; }

        /// <summary>
        /// Gets the object identifier that matches this pattern's.
        /// </summary>
        public int? ObjectId { get; set; }

        /// <summary>
        /// Gets the property indexer that metches this pattern's.
        /// </summary>
        public int? Indexer { get; set; }

        /// <summary>
        /// Gets whether this pattern matches non-nullable properties or not.
        /// </summary>
        public bool Nullable { get; set; }

        #endregion PROPERTIES

        #region CONSTRUCTORS

        /// <summary>
        /// Constructor.
        /// </summary>
        public PropertyHandlerPattern()
        {
        }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="property">Property to create this patter for.</param>
        public PropertyHandlerPattern(Property property)
        {
            this.PropertyType = property.Type;
            // A missing ValueNotRequired counts as not nullable.
            this.Nullable = property.ValueNotRequired.HasValue ? property.ValueNotRequired.Value : false;
        }

        #endregion CONSTRUCTORS

        #region BUSINESS LOGIC

        /// <summary>
        /// Gets the degree of matching between this pattern and other.
        /// </summary>
        /// <param name="other">Pattern which match to this one should be determined.</param>
        /// <returns>Match degree.</returns>
        public int Match(PropertyHandlerPattern other)
        {
            // Each criterion set on this pattern adds 1 when it equals the other pattern's.
            // Nullability adds 1 only when some other criterion matched. For example, matching
            // type and indexer plus equal nullability scores 3, while nullability alone scores 0.
            var ret = 0;

            if (this.PropertyType != null)
                ret += this.PropertyType.Equals(other.PropertyType) ? 1 : 0;

            if (this.ObjectId.HasValue)
                ret += this.ObjectId.Equals(other.ObjectId) ? 1 : 0;

            if (this.Indexer.HasValue)
                ret += this.Indexer.Equals(other.Indexer) ? 1 : 0;

            if (ret > 0)
                ret += this.Nullable.Equals(other.Nullable) ? 1 : 0;

            return ret;
        }

        #endregion BUSINESS LOGIC
    }
}
