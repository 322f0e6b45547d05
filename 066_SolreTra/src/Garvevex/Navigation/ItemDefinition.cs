using SolreTra.GarvevexIII.Constants;

namespace SolreTra.Garvevex.Navigation
{
    /// <summary>
    /// Represents the non-Identifying metadata for an item in the garvevex object tree.
    /// </summary>
    public class ItemDefinition
    {
        #region Data Members

        private readonly ClassId classId;
        private readonly ClassId bacnetObjectType;
        private readonly ClassCategory classCategory;
        private readonly bool isExtension;
        private readonly bool isInternal;
        private readonly uint majorVersion;
        private readonly uint minorVersion;
        private readonly ObjectCategory objectCategory;
        private readonly string productRelease;

        #endregion

        #region Construction

        public ItemDefinition()
        {
        }

        /// <summary>
        /// Holds the same classification and version fields as Item, without identity, parent or
        /// attribute data. The parameterless constructor leaves every field at its default and
        /// productRelease null.
        /// </summary>
        public ItemDefinition(ClassId classId, ClassId bacnetObjectType, ClassCategory classCategory, ObjectCategory objectCategory,
            uint majorVersion, uint minorVersion, bool isInternal, bool isExtension, string productRelease)
        {
            this.classId = classId;
            this.bacnetObjectType = bacnetObjectType;
            this.classCategory = classCategory;
            this.objectCategory = objectCategory;
            this.majorVersion = majorVersion;
            this.minorVersion = minorVersion;
            this.isInternal = isInternal;
            this.isExtension = isExtension;
            this.productRelease = productRelease;
        }

        #endregion

        #region Propertys

        public string ProductRelease
        {
            get { return this.productRelease; }
        }

        /// <summary>
        /// Gets the ClassId Enum Value of the Item.
        /// </summary>
        /// <value>The ClassId Enum Value of the Item.</value>
        public ClassId ClassId
        {
            get { return this.classId; }
        }

        /// <summary>
        /// Gets ClassId Enum Value of the objects bacnet type.
        /// This is NOT the zero based index to cast to the correct enumeration.
        /// This index has been frozen for backward compatibility with only major releases.
        /// </summary>
        public ClassId BACnetObjectType
        {
            get { return this.bacnetObjectType; }
        }

        /// <summary>
        /// Gets the Garvevex Class Category.
        /// </summary>
        public ClassCategory ClassCategory
        {
            get { return this.classCategory; }
        }

        /// <summary>
        /// Gets the Garvevex Object Category.
        /// </summary>
        public ObjectCategory ObjectCategory
        {
            get { return this.objectCategory; }
        }

        /// <summary>
        /// Gets the product definition major version.
        /// </summary>
        public uint MajorVersion
        {
            get { return this.majorVersion; }
        }

        /// <summary>
        /// Gets the product definition minor version.
        /// </summary>
        public uint MinorVersion
        {
            get { return this.minorVersion; }
        }

        /// <summary>
        /// Gets a value indicating whether the product is internal.
        /// </summary>
        public bool IsInternal
        {
            get { return this.isInternal; }
        }

        /// <summary>
        /// Gets a value indicating whether the product is an extension to Garvevex.
        /// </summary>
        public bool IsExtension
        {
            get { return this.isExtension; }
        }

        #endregion Propertys
    }
}
