using SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces.Elements;
using System.Linq;

namespace SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces
{
    /// <summary>
    /// A class that represents the analog output point's override object in the default interface.
    /// </summary>
    public class GenericOutputPointOverrideModel : GenericOutputPointModel
    {
        /// <summary>
        /// The point override element that the model represents.
        /// </summary>
        private PointOverrideElement OverrideElement { get; }
        /// <summary>
        /// A preset prefix replaces the interface's default prefix. If the preset has no prefix,
        /// the name falls back to the template's default.
        /// </summary>
        public override string DefaultPointName
        {
            get
            {
                var presetOverride = OverrideElement.Parent as PresetElement;
                if (presetOverride?.Prefix != null)
                    return PadPrefix(presetOverride.Prefix) + Name;
                return base.DefaultPointName;
            }
        }
        /// <summary>
        /// Creates a new instance of the output override from a preset element.
        /// </summary>
        /// <param name="genericOutputPointModel">The generic output point model that the override is based off of.</param>
        /// <param name="pointOverrideElement">The point override element to create the model from.</param>
        internal GenericOutputPointOverrideModel(GenericOutputPointModel genericOutputPointModel, PointOverrideElement pointOverrideElement) : base(genericOutputPointModel)
        {
            // Type properties from the preset are applied over the copied template values. This
            // happens only when the override carries value data.
            OverrideElement = pointOverrideElement;
            // Overload the type properties.
            if (pointOverrideElement.Value != null && pointOverrideElement.Value.Data != null)
                GenericInterfaces.TypeProperties.Update(typeProps, pointOverrideElement.Value.Data);
            // Apply the overridden attribute values.
            foreach (OverrideAttributeElement overrideAttrElement in pointOverrideElement.Attributes)
            {
                // Attribute ids are scoped by point, as point id, '#', attribute reference. For
                // example, point "p1" with reference "a" becomes "p1#a". A reference the template
                // does not have gives null and fails on Update.
                var reference = genericOutputPointModel.Id + "#" + overrideAttrElement.Reference;
                attributes.Where(a => a.Id == reference).FirstOrDefault().Update(overrideAttrElement);
            }
        }
    }
}
