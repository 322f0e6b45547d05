/*
 * Abstract base for the data properties of a point attribute, with static routines that fill a
 * table of them keyed by measurement system. The first Update builds fresh entries from a
 * definition element: Float data creates one FloatProperties under Imperial and a copy under
 * Metric, then refines each system named by a Measurement child, while Enum and Boolean data
 * create a single entry under None. The second Update applies an override on top of those entries
 * and must run after the first.
 */
namespace SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces
{
    using Elements;
    using System;
    using System.Linq;
    using SolreTra.Tools.Useful.Collections;

    public abstract class TypeProperties
    {
        public static readonly string GarvevexDictionary = "urn:SolreTra:Garvevex:Dictionary";

        internal static void Update(OneToOneDictionary<MeasurementSystem, TypeProperties> typeProps, AnyDataTypeElement anyDataTypeElement)
        {
            // Dispatches on the ElementName string rather than the runtime type, so each cast
            // below relies on that name matching the class; an unknown name throws.
            switch (anyDataTypeElement.ElementName)
            {
                case "Float":
                
                    var element = anyDataTypeElement as FloatElement;
                    var floatProperties  = new FloatProperties();
                    floatProperties.Update(anyDataTypeElement as FloatElement);
                    
                    typeProps[MeasurementSystem.Imperial] = floatProperties;
                    // Metric is set from floatProperties.Copy() rather than the same reference,
                    // and the Measurement loop then updates each system's entry by key.
                    typeProps[MeasurementSystem.Metric] = floatProperties.Copy();

                    if (element.Measurement.Any())
                    {
                        foreach (var measurement in element.Measurement)
                        {
                            ((FloatProperties)typeProps[measurement.System]).Update(measurement);
                        }
                    }
                    break;

                case "Enum":
                
                    var enumProperties = new EnumProperties();
                    enumProperties.Update(anyDataTypeElement as EnumElement);

                    typeProps[MeasurementSystem.None] = enumProperties;
                    break;

                case "Boolean":
                
                    var booleanProperties = new BooleanProperties();
                    booleanProperties.Update(anyDataTypeElement as BooleanElement);

                    typeProps[MeasurementSystem.None] = booleanProperties;
                    break;

                default:
                    throw new Exception("Unexpected element type: " + anyDataTypeElement.ElementName);
            }
        }

        internal static void Update(OneToOneDictionary<MeasurementSystem, TypeProperties> typeProps, OverrideAnyDataTypeElement overrideAnyDataTypeElement)
        {
            // A null override is ignored and leaves the table unchanged.
            if (overrideAnyDataTypeElement != null)
            {
                OverrideAnyDataTypeElement anyDataTypeElement = overrideAnyDataTypeElement;

                switch (anyDataTypeElement.ElementName)
                {
                    case "Float":
                        
                        // The override's general values go to both Imperial and Metric before
                        // measurement children refine single systems, so a measurement-specific
                        // value wins over the general one.
                        var element = anyDataTypeElement as FloatOverrideElement;

                        ((FloatProperties)typeProps[MeasurementSystem.Imperial]).Update(element);
                        ((FloatProperties)typeProps[MeasurementSystem.Metric]).Update(element);

                        if (element.Measurement.Any())
                        {
                            foreach (var measurement in element.Measurement)
                            {
                                ((FloatProperties)typeProps[measurement.System]).Update(measurement);
                            }
                        }
                        break;

                    case "Enum":

                        // The definition must have stored EnumProperties under None; with any
                        // other entry the as cast yields null and the Update call throws.
                        var enumProperties = typeProps[MeasurementSystem.None] as EnumProperties;

                        enumProperties.Update(anyDataTypeElement as EnumOverrideElement);

                        break;

                    case "Boolean":

                        var booleanProperties = typeProps[MeasurementSystem.None] as BooleanProperties;

                        booleanProperties.Update(anyDataTypeElement as BooleanOverrideElement);

                        break;

                    default:
                        throw new Exception("Unexpected element type: " + anyDataTypeElement.ElementName);
                }
            }
        }

        /// <summary>
        /// Used when cloning a PointAttributeModel and when deriving the Metric entry from the
        /// Imperial one.
        /// </summary>
        public abstract TypeProperties Copy();
    }
}
