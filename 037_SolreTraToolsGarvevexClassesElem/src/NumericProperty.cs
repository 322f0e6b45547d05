/*
 * Describes a numeric property through up to four optional children: Cov, Range, Unit and
 * Precision. Parsing fills whichever ones appear, and ToNode writes back only the ones that are
 * set.
 */
using System.Collections.Generic;
using SolreTra.Tools.Garvevex.Useful.Xml;
using SolreTra.Tools.Useful.DataStructures;

namespace SolreTra.Tools.Garvevex.Classes.Elements
{
    [ElementName(name: "numericProp")]
    public class NumericProperty: ClassDataElement, IProperty
    {
        public Cov Cov { get; set; }
        public Range Range { get; set; }
        public Unit Unit { get; set; }
        public Precision Precision { get; set; }

        public NumericProperty(out Helpers.Future<ClassDataElement> parentFuture,
                               Cov cov, Range range, Unit unit, Precision precision): base(out parentFuture)
        {
            Cov = cov;
            Range = range;
            Unit = unit;
            Precision = precision;
        }

        public NumericProperty(ClassDataElement parent, DomNode node): base(parent, node)
        {
            foreach (var e in node.Content)
            {
                // Children of any other type are created and then discarded without error, and a
                // repeated child type keeps the last one seen.
                var element = ClassDataElementFactory.Create(this, e);
                if (element is Cov c) Cov = c;
                else if (element is Range r) Range = r;
                else if (element is Unit u) Unit = u;
                else if (element is Precision p) Precision = p;
            }
        }

        public override DomNode ToNode()
        {
            // Output order is fixed as Range, Unit, Cov, Precision whatever the order in the
            // source, so a round trip can reorder children; the capacity matches the four possible
            // children.
            var nodes = new List<DomNode>(4);
            if (Range != null) nodes.Add(Range.ToNode());
            if (Unit != null) nodes.Add(Unit.ToNode());
            if (Cov != null) nodes.Add(Cov.ToNode());
            if (Precision != null) nodes.Add(Precision.ToNode());
            return new DomNode(DomConstants.JalberioNamespace + ElementName, Attributes, nodes);
        }
    }
}
