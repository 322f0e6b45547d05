/*
 * Starts from a deep copy of a generic input point model and applies a preset's point override to
 * it. The override's value data is overlaid onto the type properties. Each override attribute then
 * updates the matching copied attribute.
 */
using System.Linq;
using SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces.Elements;
using SolreTra.Tools.Useful.Collections;
using SolreTra.Tools.Useful.Extensions;

namespace SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces
{
    public class GenericInputPointOverrideModel : GenericInputPointModel
    {
        private PointOverrideElement OverrideElement { get; }

        /// <summary>
        /// Uses the PresetElement parent's prefix when there is one; otherwise it falls back to the
        /// base name built from the points prefix.
        /// </summary>
        public override string DefaultPointName { get { return ((OverrideElement.Parent as PresetElement)?.Prefix == null ? base.DefaultPointName : PadPrefix((OverrideElement.Parent as PresetElement).Prefix) + Name); } }

        internal GenericInputPointOverrideModel(GenericInputPointModel genericInputPointModel, PointOverrideElement pointOverrideElement) : base(genericInputPointModel)
        {
            OverrideElement = pointOverrideElement;

            // The base copy already holds the type properties, so they change only when the
            // override carries value data.
            if (pointOverrideElement.Value != null && pointOverrideElement.Value.Data != null)
            {
                GenericInterfaces.TypeProperties.Update(typeProps, pointOverrideElement.Value.Data);
            }

            foreach (OverrideAttributeElement overrideAttributeElement in pointOverrideElement.Attributes)
            {
                // Locate the target AttributeModel corresponding to this override
                string reference = genericInputPointModel.Id + "#" + overrideAttributeElement.Reference;

                // When no attribute has that Id, FirstOrDefault yields null and the Update call
                // throws NullReferenceException.
                attributes.Where(a => a.Id == reference).FirstOrDefault().Update(overrideAttributeElement);
            }
        }
    }
}
