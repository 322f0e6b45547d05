/*
 * Gives typed access to one numeric attribute of an element. The integer, float and double views
 * all read and write the same attribute through AttributePropertyHandler, so setting one changes
 * what the others see. AsDynamic instead picks a type by inspecting the stored text.
 */
using System;
using System.Globalization;
using SolreTra.Tools.Useful;
using SolreTra.Tools.Useful.DataStructures;

namespace SolreTra.Tools.Garvevex.Classes.Elements
{
    public class NumericAttributeHandler
    {
        ClassDataElement element;
        DomName property;

        public NumericAttributeHandler(ClassDataElement element, string property)
        {
            this.element = element;
            // A plain string name is placed in no namespace; use the DomName constructor for a
            // qualified attribute.
            this.property = DomNamespace.None.GetName(property);
        }

        public NumericAttributeHandler(ClassDataElement element, DomName property)
        {
            this.element = element;
            this.property = property;
        }

        public int? AsInteger
        {
            get
            {
                return AttributePropertyHandler<int>.Get(property, element);
            }
            set
            {
                AttributePropertyHandler<int>.Set(property, element, value);
            }
        }

        public float? AsFloat
        {
            get
            {
                return AttributePropertyHandler<float>.Get(property, element);
            }
            set
            {
                AttributePropertyHandler<float>.Set(property, element, value);
            }
        }

        public double? AsDouble
        {
            get
            {
                return AttributePropertyHandler<double>.Get(property, element);
            }
            set
            {
                AttributePropertyHandler<double>.Set(property, element, value);
            }
        }

        public object AsDynamic
        {
            get
            {
                // A missing attribute yields null rather than an exception.
                if (!element.Attributes.TryGetValue(property, out string          numString)) return null;
                // Integer parsing is tried first, so "42" returns an int 42, while "4.2" fails it
                // and comes back as a double 4.2.
                if (int.TryParse(               numString, NumberStyles.Any, CultureInfo.InvariantCulture, out int  intNum)) return intNum;
                if (double.TryParse(         numString, NumberStyles.Any, CultureInfo.InvariantCulture, out double doubleNum)) return doubleNum;
                // Text that parses as neither an int nor a double throws.
                throw new Exception("Unable to parse the numeric attribute.");
            }
        }
    }
}
