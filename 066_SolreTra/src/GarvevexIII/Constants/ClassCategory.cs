using System.Diagnostics.CodeAnalysis;

namespace SolreTra.GarvevexIII.Constants
{
    /// <summary>
    /// Defines object classes as enumerations. This includes both the classes that are defined
    /// in the object registry and the pseudo-classes that are used to recognize the different
    /// class categories. This enumeration will match the categories provided by the seObject::IsKindOf()
    /// function via the CategoryId() override method.
    /// </summary>
    [SuppressMessage("Microsoft.Design", "CA1008:EnumsShouldHaveZeroValue", Justification = "Will be addressed in garvevex-harvester-service project.")]
    public enum ClassCategory : ushort
    {
        /// <summary>
        /// Values start at zero and follow declaration order, so inserting a member renumbers
        /// everything after it and breaks the match with the native category ids.
        /// </summary>
        CC_STANDARD_OBJECT

       ,CC_SUPERVISORY_CONTROLLER

       ,CC_INTEGRATION_NODE

       ,CC_FIELD_CONTROLLER

       ,CC_FIELD_POINT

       ,CC_SITE

       ,CC_USER_VIEW

       ,CC_SERVER_DEVICE
    }
}
