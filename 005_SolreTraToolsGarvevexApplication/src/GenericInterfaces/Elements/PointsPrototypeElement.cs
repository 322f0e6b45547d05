/*
 * Abstract base holding the attributes shared by point elements (id, class, description, instance,
 * name and an optional update rate) plus their list of override attribute children. It is marked
 * as the placeholder type for InputElement and OutputElement.
 */
using System;
using System.Collections.Generic;
using SolreTra.Tools.Useful.DataStructures;

namespace SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces.Elements {
    [PlaceHolderTypeFor(typeof(InputElement))]
    [PlaceHolderTypeFor(typeof(OutputElement))]
    internal abstract class PointsPrototypeElement : GenericInterfaceElement {
        [AttributeName("id")]
        public String Id { get; protected set; }
        [AttributeName("class")]
        public UInt16 Class { get; protected set; }
        [AttributeName("description")]
        public String Description { get; protected set; }
        [AttributeName("instance")]
        public UInt32 Instance { get; protected set; }
        [AttributeName("name")]
        public String Name { get; protected set; }
        [AttributeName("updateRate")]
        public UInt16? UpdateRate { get; protected set; }

        /// <summary>
        /// Yields the list's entries one at a time, so callers cannot cast the result back to the
        /// List. Changing the list while a caller is enumerating throws InvalidOperationException.
        /// </summary>
        public IEnumerable<OverrideAttributeElement> Attributes { get { foreach (var a in attributes) yield return a; } }
        [ChildElement]
        protected List<OverrideAttributeElement> attributes = new List<OverrideAttributeElement>();

        public PointsPrototypeElement(GenericInterfaceElement parent, DomNode node) : base(parent, node) { }
    }
}
