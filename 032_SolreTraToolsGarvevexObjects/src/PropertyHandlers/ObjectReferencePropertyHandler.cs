/*
 * Converts an object-reference property between its value form and its stored element, and checks
 * that the reference points to an existing object of an allowed class. ElementToValue reads either
 * colon-separated BACoid attributes or the element's text content, and ValueToElementState writes
 * the same forms back, so the two methods must stay symmetric. CreateElement builds a new element
 * from a value and attaches it to an optional parent. Reference changes and unregistering are
 * reported to the shared State.
 */
using SolreTra.Tools.Garvevex.Objects.Elements;
using SolreTra.Tools.Garvevex.Objects.Global;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using SolreTra.Tools.Useful;
using SolreTra.Tools.Useful.Extensions;
using SolreTra.Tools.Validations;
using ClassSet = SolreTra.Tools.Garvevex.Constants.ClassSet;
using AttributeSet = SolreTra.Tools.Garvevex.Constants.AttributeSet;
using SolreTra.Tools.Garvevex.Objects.UndoRedo;
using SolreTra.Tools.Useful.DataStructures;

namespace SolreTra.Tools.Garvevex.Objects.PropertyHandlers
{
    /// <summary>Provides a handler for the PropertyType='ObjectReference'.</summary>
    public class ObjectReferencePropertyHandler : GenericPropertyHandler<Garvevex.Objects.ObjectReference, Elements.ObjectReference, Classes.Elements.ObjectReferenceProperty>, IReferenceProperty
    {
        /// <summary>
        /// Attribute names used in the stored element; the devBACoid and BACoid pair marks an
        /// external reference, and BACoid alone marks a local one.
        /// </summary>
        private static readonly DomName DeviceBacOidAttributeName = DomNamespace.None.GetName("devBACoid");
        private static readonly DomName BacOidAttributeName = DomNamespace.None.GetName("BACoid");
        private static readonly DomName ClassIdAttributeName = DomNamespace.None.GetName("classid");

        #region CONSTRUCTORS

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="parentHandler">The parent property handler. Non-null if this handler describes a nested property.</param>
        /// <param name="property">The description of this property, taken from the class data..</param>
        /// <param name="indexer">The indexer that identifies this property.</param>
        /// <param name="objectValue">The value that contains this value.</param>
        /// <param name="defaultElementFunc">A function used to retrieve the element that defines the default value for this handler.</param>
        /// <param name="state"></param>
        public ObjectReferencePropertyHandler(PropertyHandler parentHandler, Classes.Elements.IProperty property,
            int indexer, IValueContainer objectValue, Func<int, Classes.Elements.IValue> defaultElementFunc, Global.State state) :
            base(parentHandler, property, indexer, objectValue, _ => new Garvevex.Objects.ObjectReference(""), state)
        {
        }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="parentHandler">The parent property handler. Non-null if this handler describes a nested property.</param>
        /// <param name="property">The description of this property, taken from the class data..</param>
        /// <param name="indexer">The indexer that identifies this property.</param>
        /// <param name="objectValue">The value that contains this value.</param>
        /// <param name="state"></param>
        public ObjectReferencePropertyHandler(PropertyHandler parentHandler, Classes.Elements.IProperty property,
            int indexer, IValueContainer objectValue, Global.State state) :
            base(parentHandler, property, indexer, objectValue, i => new Garvevex.Objects.ObjectReference(""), state)
        {
        }

        #endregion CONSTRUCTORS

        #region IPropertyHandler IMPLEMENTATIONS

        protected override Elements.ObjectReference CreateElement(IValueParent parentContainer, Garvevex.Objects.ObjectReference value)
        {
            var ret = new Elements.ObjectReference(parentContainer?.AsObjectElement(), State);
            // The element is filled from the same state that ValueToElementState produces, so
            // stored elements and ElementToValue agree on the format.
            this.ValueToElementState(value).Restore(ret);

            // Installing the element into the parent is done here, so callers that pass a parent
            // get the element already attached.
            if (parentContainer != null)
                parentContainer.Value = ret;

            return ret;
        }

        protected override Garvevex.Objects.ObjectReference ElementToValue(ObjectElementWithContent content)
        {
            // An element carrying the BACoid attribute takes precedence over its text content.
            if (content.Attributes.TryGetValue(BacOidAttributeName, out var valueBacOid))
            {
                // With devBACoid present as well, the device id and the object id are parsed as a
                // pair.
                if (content.Attributes.TryGetValue(DeviceBacOidAttributeName, out var deviceBacOid))
                    return new Garvevex.Objects.ObjectReference(BACoid.ParseColonSeparatedBACoid(deviceBacOid),
                        BACoid.ParseColonSeparatedBACoid(valueBacOid));

                return new Garvevex.Objects.ObjectReference(BACoid.ParseColonSeparatedBACoid(valueBacOid));
            }

            // Without BACoid attributes, the text content is taken as the reference.
            return new Garvevex.Objects.ObjectReference(content.Content);
        }

        protected override ElementState ValueToElementState(Garvevex.Objects.ObjectReference value)
        {
            // Each format is written the way ElementToValue reads it back: text content for fully
            // qualified references, attributes for BACoid forms.
            switch (value.Reference.Format)
            {
                case ReferenceFormat.FullyQualified:
                    return new ElementState(value.Reference.AsFullyQualifiedReference().Value);
                case ReferenceFormat.BACoid:
                    var bacOid = value.Reference.AsBACoidReference().Value;
                    // The id is written as its integer value; for example, an id whose enum value
                    // is 3 with instance 7 is stored as "3:7".
                    return new ElementState(null, new KeyValuePair<DomName, string>(BacOidAttributeName,
                        string.Format(CultureInfo.InvariantCulture, "{0}:{1}", (int)bacOid.Id, bacOid.Instance)));
                case ReferenceFormat.ExternalBACoid:
                    var deviceBacOid = value.Reference.AsExternalBACoidReference().Device;
                    var valueBacOid = value.Reference.AsExternalBACoidReference().Object;
                    // Content is null here and both ids are stored as attributes, which
                    // ElementToValue turns back into a device and object pair.
                    return new ElementState(null, new KeyValuePair<DomName, string>(DeviceBacOidAttributeName,
                        string.Format(CultureInfo.InvariantCulture, "{0}:{1}", (int)deviceBacOid.Id, deviceBacOid.Instance)),
                        new KeyValuePair<DomName, string>(BacOidAttributeName,
                        string.Format(CultureInfo.InvariantCulture, "{0}:{1}", (int)valueBacOid.Id, valueBacOid.Instance)));
            }

            // Any other format is stored as empty content.
            return new ElementState("");
        }

        protected override List<Failure> ValidateDataType()
        {
            var ret = new List<Failure>();
            var type = this.Property;

            var container = this.GetParentObject();
            // The reference's text form is the key looked up among sibling items; an empty
            // reference yields no failures.
            var refer = this.Value.ToString();

            if (string.IsNullOrEmpty(refer))
                return ret;

            // Searches the items of the collection holding the containing object for one whose
            // ItemReference string equals the reference; null when none matches.
            var refObject =
                ((Garvevex.Objects.Elements.Objects)container.Element.Parent).Items.Where(o => o.Contains(AttributeSet.ItemReference) && ((Elements.String)o[AttributeSet.ItemReference]).Content == refer).FirstOrDefault();

            var classIdAttribute = refObject?.Attributes[ClassIdAttributeName];

            ClassSet? classId = null;
            // The classid attribute is read as an integer and narrowed through ushort to ClassSet.
            if (classIdAttribute != null)
                classId = (ClassSet)(ushort)(classIdAttribute.ToInt32());


            // No class id means the lookup found no object, or the found object has no classid
            // attribute.
            if (!classId.HasValue)
            {
                var failure = new Failure("failure.objref.ref.not.found", Severity.Error, State.Strings, this, refer);
                ret.Add(failure);
            }

            // When the property restricts its target classes, the class id must appear in that
            // list.
            if (type.Classes != null)
            {
                var c = type.Classes.Where(cc => cc.Id == classId).FirstOrDefault();
                if (c == null)
                {
                    var failure = new Failure("failure.objref.not.in.list", Severity.Error, State.Strings, this, classId);
                    ret.Add(failure);
                }
            }

            return ret;
        }

        #endregion IPropertyHandler IMPLEMENTATIONS

        #region IReferencePropertyHandler

        public Objects.Reference GetReferenceValue()
        {
            return this.Value.Reference;
        }

        public void UpdateReference(Objects.Reference value)
        {
            // Assigning Value goes through the base setter, which stores the value and then
            // notifies watchers and parent handlers.
            this.Value = new Garvevex.Objects.ObjectReference(value);
        }

        protected override void NotifyReferenceChanged(Garvevex.Objects.ObjectReference previousValue)
        {
            // Passes the replaced reference, so State receives both this handler and the reference
            // it held before the change.
            State.NotifyReferencePropertyHandlerValueChanged(this, previousValue.Reference);
        }

        protected internal override void Unregister()
        {
            base.Unregister();
            // Runs after the base call clears ParentHandler, and reports the current reference so
            // State can drop this handler's registration for it.
            State.UnregisterPropertyHandler(this, Value.Reference);
        }

        #endregion IReferencePropertyHandler
        #region OVERRIDE TYPE INFORMATION

        /// <summary>
        /// Gets the type identifier of this handler.
        /// </summary>
        public override PropertyHandlerTypes HandlerType => PropertyHandlerTypes.ObjectReference;

        #endregion OVERRIDE TYPE INFORMATION
    }
}
