/*
 * Wraps a PresetElement and produces the point models the preset yields, pairing each point
 * template with the override whose Reference equals the template element's Id. The overrides are
 * collected into a cached dictionary on first use. Entries wraps matched input and output
 * templates in override models and passes unmatched ones through unchanged.
 */
namespace SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces
{
    using Elements;
    using System.Collections.Generic;
    using SolreTra.Tools.Useful.Collections;

    public class Preset
    {
        internal PresetElement Element { get; }
        public string Id => Element.Id;
        public string Name => Element.Name;
        public string Prefix => Element.Prefix;
        private OneToOneDictionary<string, PointOverrideElement> pointOverrides { get; set; }
        private IOneToOneReadOnlyDictionary<string, PointOverrideElement> PointOverrides
        {
            get
            {
                // Built on the first read and cached in pointOverrides, so changes to
                // Element.Points after that are not seen.
                if (pointOverrides == null)
                {
                    pointOverrides = new OneToOneDictionary<string, PointOverrideElement>(null, null);

                    foreach (var overr in Element.Points)
                    {
                        pointOverrides[overr.Reference] = overr;
                    }
                }

                return pointOverrides.AsReadOnly();
            }
        }
        private IOneToOneReadOnlyDictionary<string, GenericPointModel> Points { get; }
        private List<GenericPointModel> PointTemplates { get; }
        public IEnumerable<GenericPointModel> Entries
        {
            get
            {
                var overrides = PointOverrides;

                foreach (GenericPointModel pointTemplate in PointTemplates)
                {
                    // Only input and output templates are yielded; a template of any other
                    // GenericPointModel type is skipped silently.
                    if (pointTemplate is GenericInputPointModel input)
                    {
                        var key = input.Element.Id;
                        
                        if (overrides.TryGetValue(key, out var overr))
                        {
                            // A new override model is created on each enumeration of Entries, so
                            // repeated enumerations give distinct objects for overridden points.
                            yield return new GenericInputPointOverrideModel(input, overr);
                        }
                        else
                        {
                            yield return pointTemplate;
                        }
                    }
                    else if (pointTemplate is GenericOutputPointModel output)
                    {
                        var key = output.Element.Id;

                        if (overrides.TryGetValue(key, out var overr))
                        {
                            yield return new GenericOutputPointOverrideModel(output, overr);
                        }
                        else
                        {
                            yield return pointTemplate;
                        }
                    }
                }
            }
        }

        internal Preset(PresetElement element, IOneToOneReadOnlyDictionary<string, GenericPointModel> points, IEnumerable<GenericPointModel> pointTemplates)
        {
            Element = element;
            Points = points;
            // Copied into a new list so later changes to the passed sequence do not alter the
            // templates.
            this.PointTemplates = new List<GenericPointModel>(pointTemplates);
        }
    }
}
