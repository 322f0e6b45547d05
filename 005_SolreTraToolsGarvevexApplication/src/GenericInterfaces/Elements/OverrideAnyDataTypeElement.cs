/*
 * Has no element name of its own, so a child field of this type accepts nodes named for the float,
 * enum or boolean override types it lists.
 */
using SolreTra.Tools.Useful.DataStructures;

namespace SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces.Elements
{
    /// <summary>
    /// Represents a data point override element.
    /// </summary>
    [PlaceHolderTypeFor(typeof(FloatOverrideElement))]
    [PlaceHolderTypeFor(typeof(EnumOverrideElement))]
    [PlaceHolderTypeFor(typeof(BooleanOverrideElement))]
    internal abstract class OverrideAnyDataTypeElement : GenericInterfaceElement
    {
        public OverrideAnyDataTypeElement(GenericInterfaceElement parent, DomNode node) : base(parent, node) { }
    }
}
