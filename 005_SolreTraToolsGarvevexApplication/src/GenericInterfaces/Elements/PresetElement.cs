/*
 * Element named Preset under ApplicationsElement, with id, name and prefix attributes and a list
 * of point override children.
 */
using System;
using SolreTra.Tools.Useful.DataStructures;
using System.Collections.Generic;

namespace SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces.Elements {
    [ElementName("Preset")]
    [ElementParent(typeof(ApplicationsElement))]
    internal class PresetElement : GenericInterfaceElement {
        [AttributeName("id")]
        public String Id { get; private set; }
        [AttributeName("name")]
        public String Name { get; private set; }
        [AttributeName("prefix")]
        public String Prefix { get; private set; }

        /// <summary>
        /// Yields the private list's entries one at a time, so callers can read the points but not
        /// add to or remove from the list.
        /// </summary>
        public IEnumerable<PointOverrideElement> Points { get { foreach (var point in points) yield return point; } }
        [ChildElement]
        private List<PointOverrideElement> points = new List<PointOverrideElement>();

        public PresetElement(GenericInterfaceElement parent, DomNode node) : base(parent, node) { }
    }
}
