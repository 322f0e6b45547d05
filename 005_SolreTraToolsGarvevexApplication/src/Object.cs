/*
 * Wraps one object element of a configuration document together with an Objects API object built
 * from its class data, and exposes the object's identity (class, instance, reference), BACnet
 * exposure, descriptions and XML import and export. The owning Objects collection resolves
 * references to objects, lists children and descendants, and holds the reference counts that gate
 * instance changes. Four callbacks given at construction report reference changes, identifier
 * changes, deletion and extra validation back to the owner. Changing Instance or Parent rewrites
 * the reference of this object and of every object below it, and an instance change is carried
 * over to a paired hardware point or non-miscellaneous control point or sensor. Once Delete
 * succeeds, any member that reads Properties throws.
 */
using SolreTra.Tools.Garvevex.Objects.Elements;
namespace SolreTra.Tools.Garvevex.Applications.Controllers
{
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Linq;
    using System.Text;
    using SolreTra.Tools.Garvevex.Classes;
    using SolreTra.Tools.Garvevex.Classes.Elements;
    using SolreTra.Tools.Garvevex.Constants;
    using SolreTra.Tools.Garvevex.Objects;
    using SolreTra.Tools.Garvevex.Objects.Global;
    using SolreTra.Tools.Garvevex.Objects.PropertyHandlers;
    using SolreTra.Tools.Garvevex.Useful.Xml;
    using SolreTra.Tools.Useful.DataStructures;
    using SolreTra.Tools.Useful.Exceptions;
    using SolreTra.Tools.Useful.Extensions;
    using SolreTra.Tools.Useful.Extensions.Exceptions;
    using SolreTra.Tools.Useful.Xml;
    using SolreTra.Tools.Validations;

    public class Object : SolreTra.Tools.Validations.IValidatable, SolreTra.Tools.Garvevex.Plugins.Validations.IValidatableObject
    {
        /// <summary>
        /// Attribute name in no namespace for the element's full reference string, written together
        /// with the FullyReferenced property.
        /// </summary>
        private static readonly DomName RefAttributeName = DomNamespace.None.GetName("ref");

        /// <summary>
        /// Attribute name holding the class number that the constructors parse into ClassId.
        /// </summary>
        private static readonly DomName ClassIdAttributeName = DomNamespace.None.GetName("classid");

        /// <summary>
        /// Attribute name holding the instance number as text, kept in step with the identifier
        /// property.
        /// </summary>
        private static readonly DomName ObjectIdAttributeName = DomNamespace.None.GetName("objectid");

        /// <summary>
        /// Called with the old and new reference each time the private Reference setter runs, which
        /// includes once for each descendant during an instance change.
        /// </summary>
        private Action<string, string> updateReferenceCallback;

        /// <summary>
        /// Called once per real instance change with the old and new identifier, after the property
        /// and the objectid attribute have been updated.
        /// </summary>
        private Action<BACoid, BACoid> updateObjectIdentifierCallback;

        /// <summary>
        /// Called from Delete before the Objects API object is deleted, so the owner is told while
        /// the object is still usable.
        /// </summary>
        private Action<Object> deleteCallback;

        /// <summary>
        /// Supplies extra failures that Validate appends after the property failures.
        /// </summary>
        private Func<Object, List<Failure>> validateCallback;

        /// <summary>
        /// Wraps an element that already carries its ref and classid attributes; unlike the other
        /// constructor it does not write the identifier or the reference.
        /// </summary>
        internal Object(Objects objects, SolreTra.Tools.Garvevex.Objects.Elements.Object element, SolreTra.Tools.Garvevex.Classes.Classes classdata, State globalState, Action<string, string> updateReferenceCallback, Action<BACoid, BACoid> updateObjectIdentifierCallback, Action<Object> deleteCallback, Func<Object, List<Failure>> validateCallback)
        {
            this.Objects = objects;
            this.Element = element;
            this.updateReferenceCallback = updateReferenceCallback;
            this.updateObjectIdentifierCallback = updateObjectIdentifierCallback;
            this.deleteCallback = deleteCallback;
            this.validateCallback = validateCallback;
            // The classid text is read as an int, narrowed to ushort and cast to ClassSet; any
            // failure on the way is rethrown wrapped, with the original as the inner exception.
            // ClassId has to be set before ObjectApi below, because the class lookup uses it.
            this.ClassId = Helpers.ThrowOnFailure(() => (ClassSet)(ushort)element.Attributes[ClassIdAttributeName].ToInt32(), inner => new Exception("Unable to determine the class from the given object. This could mean that the class is not defined or that the class id is invalid.", inner));            

            this.ObjectApi = Helpers.ThrowOnFailure(
                () =>
                    {
                        // By default the Objects API object keeps every property.
                        Func<AttributeSet, bool> predicate = attribute => true;
                        // ParentReference is kept only when the object is not a root device and
                        // the class taken from its parent reference is ControllerDevice. For
                        // example, an object under a ControllerDevice keeps it, while a root
                        // device or an object under any other class drops it. The ||
                        // short-circuits, so a root reference never has its parent parsed.
                        if (Ref.IsRootDeviceRef(element.Attributes[RefAttributeName]) || Ref.GetClass(Ref.GetParentRef(element.Attributes[RefAttributeName])) != ClassSet.ControllerDevice)
                        {
                            predicate = attribute => attribute != AttributeSet.ParentReference;
                        }

                        // The class data is looked up by the ClassId set just above.
                        return new SolreTra.Tools.Garvevex.Objects.Object(classdata.GetClass(this.ClassId), element, globalState, predicate);
                    },
                inner => new Exception($"Unable to create an Objects API object.", inner));
        }

        /// <summary>
        /// Builds a new object from a template element: the identifier comes from bacnetClass and
        /// instance, and the reference is built from them under parent. A null parent marks a
        /// top-level device.
        /// </summary>
        internal Object(Objects objects, Object parent, SolreTra.Tools.Garvevex.Objects.Elements.Object element, SolreTra.Tools.Garvevex.Classes.Classes classdata, ClassSet bacnetClass, int instance, State globalState, Action<string, string> updateReferenceCallback, Action<BACoid, BACoid> updateObjectIdentifierCallback, Action<Object> deleteCallback, Func<Object, List<Failure>> validateCallback)
        {
            this.Objects = objects;
            this.Element = element;
            this.updateReferenceCallback = updateReferenceCallback;
            this.updateObjectIdentifierCallback = updateObjectIdentifierCallback;
            this.deleteCallback = deleteCallback;
            this.validateCallback = validateCallback;
            this.ClassId = Helpers.ThrowOnFailure(() => (ClassSet)(ushort)element.Attributes[ClassIdAttributeName].ToInt32(), inner => new Exception("Unable to determine the class from the given object. This could mean that the class is not defined or that the class id is invalid.", inner));

            this.ObjectApi = Helpers.ThrowOnFailure(
                () =>
                    {
                        Func<AttributeSet, bool> predicate = attribute => true;
                        // Same ParentReference rule as the loading constructor, but decided from
                        // the parent object's ClassId instead of by parsing the reference strings.
                        if (parent == null || parent.ClassId != ClassSet.ControllerDevice)
                        {
                            predicate = attribute => attribute != AttributeSet.ParentReference;
                        }

                        return new SolreTra.Tools.Garvevex.Objects.Object(
                            classdata.GetClass(this.ClassId),
                            element,
                            globalState,
                            predicate);
                    },
                inner => new Exception($"Unable to create an Objects API object.", inner));

            // This can only run after ObjectApi exists, because Properties reads through it.
            var instanceProperty = this.Properties[AttributeSet.ObjectIdentifier].AsBACoid();
            instanceProperty.Value = new BACoid(bacnetClass, instance);

            // A top-level object gets a device-style segment on its own. A child gets an ordinary
            // segment joined onto its parent's reference, so its reference always extends the
            // parent's.
            string reference = Ref.Join(
                parent?.Reference,
                parent == null ? 
                    Ref.DeviceBACOidToRefStringSegment(new BACoid(bacnetClass, instance)) :
                    Ref.BACOidToRefStringSegment(new BACoid(bacnetClass, instance)));

            // Both copies of the reference are written directly, so updateReferenceCallback does
            // not fire during construction.
            this.Properties[AttributeSet.FullyReferenced].AsString().Value = reference;
            this.Element.Attributes[RefAttributeName] = reference;
            // The objectid attribute repeats the instance as text, matching what the Instance
            // setter keeps up.
            this.Element.Attributes[ObjectIdAttributeName] = instance.AsString();
        }

        public Objects Objects { get; }

        #region IValidatableObject

        /// <summary>
        /// Exposes the owning collection through the plugin validation interface.
        /// </summary>
        SolreTra.Tools.Garvevex.Plugins.Validations.IObjects SolreTra.Tools.Garvevex.Plugins.Validations.IValidatableObject.Objects => this.Objects;

        #endregion

        public SolreTra.Tools.Garvevex.Objects.Elements.Object Element { get; private set; }

        /// <summary>
        /// Holds the property storage and the element state; most members here delegate to it.
        /// </summary>
        private SolreTra.Tools.Garvevex.Objects.Object ObjectApi { get; set; }

        /// <summary>
        /// Parsed from the classid attribute. This can differ from BacNetClass, which is read from
        /// the identifier property.
        /// </summary>
        public ClassSet ClassId { get; private set; }

        /// <summary>
        /// Set only at the end of a successful Delete and never reset.
        /// </summary>
        public bool Deleted { get; private set; }

        /// <summary>
        /// A class-level setting of Always or Never wins. Otherwise the object's BACnetExposed
        /// property decides: when it is absent the result is Never, when it is a boolean the result
        /// is Configurable, and any other type throws. A class value other than Always or Never
        /// also falls through to the property check.
        /// </summary>
        public BacNetExposureType BacNetExposureType
        {
            get
            {
               if (this.Class.BacNetExposed != null)
               {
                   switch (this.Class.BacNetExposed.Value)
                   {
                       case SolreTra.Tools.Garvevex.Classes.Elements.BacNetExposed.Always:
                           return BacNetExposureType.Always;
                       case SolreTra.Tools.Garvevex.Classes.Elements.BacNetExposed.Never:
                           return BacNetExposureType.Never;
                   }
               }

                var bacNetExposedProperty = this.Properties[AttributeSet.BACnetExposed];
                if (bacNetExposedProperty == null)
                {
                    return BacNetExposureType.Never;
                }

                // A property whose handler is not a boolean points to class data that does not
                // match what this code expects.
                if (bacNetExposedProperty.AsBoolean() == null)
                {
                    throw new UnexpectedClassDataException(
                        "Cannot get the BACnet Exposed property for this object. The BACnet Exposed property is expected to be a boolean, but it is of type " +
                        bacNetExposedProperty.GetTypeAsString() + ".");
                }

                return BacNetExposureType.Configurable;
            }
        }

        /// <summary>
        /// Only Configurable objects store exposure in a property that can be written.
        /// </summary>
        public bool CanSetBacNetExposed => this.BacNetExposureType == BacNetExposureType.Configurable;

        public bool BacNetExposed
        {
            get
            {
                switch (this.BacNetExposureType)
                {
                    case BacNetExposureType.Configurable:
                        // Configurable guarantees that the property exists and is a boolean, so
                        // Value can be read directly.
                        return this.Properties[AttributeSet.BACnetExposed].AsBoolean().Value;
                    case BacNetExposureType.Always:
                        return true;
                    case BacNetExposureType.Never:
                        return false;
                    default:
                        // Only reached for an enum value the switch does not list.
                        throw new InvalidProgramLocationException(
                            $"Unexpected entry in {nameof(BacNetExposureType)}: {this.BacNetExposureType.AsString()}.");
                }
            }
            set
            {
                // Callers are expected to check CanSetBacNetExposed first; Always and Never
                // objects reject any write.
                if (!this.CanSetBacNetExposed)
                {
                    throw new Exception("Cannot set the BACnet Exposed property on this object. Use CanSetBacNetExposed to determine if this object supports setting BACnet Exposed.");
                }
                 
                this.Properties[AttributeSet.BACnetExposed].AsBoolean().Value = value;
                Block block = this.AsBlock();
                // After the exposure changes, StatesText is assigned back to itself so that its
                // setter runs again with the new value. A control point primitive is tried first,
                // then a sensor primitive, then a plain StatesText enum property handled by
                // Helpers.UpdateStatesText.
                if (block != null && block.AsControlPointPrimitive()?.CanSetStatesText == true)
                {
                    block.AsControlPointPrimitive().StatesText = block.AsControlPointPrimitive().StatesText;
                }
                else if (block != null && block.AsSensorPrimitive()?.CanSetStatesText == true)
                {
                    block.AsSensorPrimitive().StatesText = block.AsSensorPrimitive().StatesText;
                }
                else if (this.Properties[AttributeSet.StatesText]?.AsEnum() is EnumerationPropertyHandler statesText)
                {
                    Helpers.UpdateStatesText(this, (EnumSet)statesText.Value.Member);
                }
            }
        }

        /// <summary>
        /// The class part of the identifier property, as opposed to ClassId from the element
        /// attribute.
        /// </summary>
        public ClassSet BacNetClass => this.Properties[AttributeSet.ObjectIdentifier].AsBACoid().Value.Id;

        public BACoid ObjectIdentifier => this.Properties[AttributeSet.ObjectIdentifier].AsBACoid().Value;

        public ObjectClass Class => this.ObjectApi.Class;

        /// <summary>
        /// Deferred: the child references are fetched when enumeration starts, and each one is
        /// resolved through the Objects indexer at that moment.
        /// </summary>
        public IEnumerable<Object> Children
        {
            get
            {
                foreach (string reference in this.Objects.GetChildrenReferences(this.Reference))
                {
                    yield return this.Objects[reference];
                }
            }
        }

        /// <summary>
        /// Deferred in the same way as Children, but over every level below this object.
        /// </summary>
        public IEnumerable<Object> Descendants
        {
            get
            {
                foreach (string reference in this.Objects.GetDescendantReferences(this.Reference))
                {
                    yield return this.Objects[reference];
                }
            }
        }

        public PropertySet Properties 
        {
            get
            {
                // Every property access checks for deletion, so any member that reads Properties
                // throws once the object is deleted.
                this.CheckDeleted();
                return this.ObjectApi.Properties;
            }
        }

        /// <summary>
        /// Kept in two places, the FullyReferenced property and the ref attribute, and the setter
        /// updates both.
        /// </summary>
        public string Reference 
        {
            get => this.Properties[AttributeSet.FullyReferenced].AsString().Value;            
            private set
            {
                // The old value has to be captured before the write so that the callback receives
                // both the old and the new reference.
                string oldReference = this.Reference;
                this.Properties[AttributeSet.FullyReferenced].AsString().Value = value;
                this.Element.Attributes[RefAttributeName] = value;
                this.updateReferenceCallback(oldReference, value);
            }
        }

        public Object Parent 
        {
            get
            {
                // A null parent reference marks a top-level object, and then the getter returns
                // null.
                string parent = Ref.GetParentRef(this.Reference);
                if (parent == null)
                {
                    return null;
                }

                return this.Objects[parent];
            }
            set
            {
                // Replaces the old parent prefix of this reference with the new parent's
                // reference, so value must not be null.
                string newReference = Ref.Reparent(Ref.GetParentRef(this.Reference), value.Reference, this.Reference);
                this.Reference = newReference;
                // ToArray takes a snapshot before any child is changed. Setting each child's
                // Parent to this recurses down the tree and rewrites every reference below onto
                // the new prefix.
                foreach (Object child in this.Objects.GetChildrenWithoutReferenceVerification(newReference).ToArray())
                {
                    child.Parent = this;
                }
            }
        }

        public int Instance
        {
            get => this.Properties[AttributeSet.ObjectIdentifier].AsBACoid().Value.Instance; 
            
            set
            {
                // An unchanged value returns at once. This also ends the mutual update with a
                // paired point: when that point sets this instance back to the value it already
                // has, the setter stops here.
                if (this.Instance == value)
                {
                    return;
                }
                
                this.CheckDeleted();

                var oldValue = this.Properties[AttributeSet.ObjectIdentifier].AsBACoid().Value;
                // All swap checks, for this object and for any paired point, run before anything
                // is changed, so a refusal leaves the counts, properties and references untouched.
                if (!this.Objects.ReferenceCounts.CanSwap(this.BacNetClass, oldValue.Instance, value))
                {
                    throw new Exception("Unable to change the object instance from {0} to {1}.".FormatInvariant(oldValue.Instance, value));
                }

                // Handle independent non-miscellaneous Control Point or Sensor updates
                // Hardware Point updates that are dependent on an associated Control Point or Sensor
                Object GetDependentControlPointOrSensorObject()
                {
                    Object dependentControlPointOrSensorObject = null;
                    var hardwarePoint = this.AsHardwarePoint();
                    if (AssociatedControlPoint(hardwarePoint, out var associatedControlPointObject))
                    {
                        dependentControlPointOrSensorObject = associatedControlPointObject;
                    }
                    else if (AssociatedSensor(hardwarePoint, out var associatedSensorObject))
                    {
                        dependentControlPointOrSensorObject = associatedSensorObject;
                    }

                    return dependentControlPointOrSensorObject;
                }

                // A hardware point checks its paired control point or sensor; any other object
                // checks its paired hardware point, if it has one.
                if (this.AsHardwarePoint() != null)
                {
                    if (GetDependentControlPointOrSensorObject() is Object associatedControlPointOrSensorObject)
                    {
                        var associatedControlPointOrSensorObjectBacNetClass = associatedControlPointOrSensorObject.BacNetClass;
                        var associatedControlPointOrSensorObjectInstance = associatedControlPointOrSensorObject.Instance;

                        // A paired point that already uses the new instance needs no swap check.
                        if (associatedControlPointOrSensorObjectInstance != value)
                        {
                            if (!this.Objects.ReferenceCounts.CanSwap(associatedControlPointOrSensorObjectBacNetClass, associatedControlPointOrSensorObjectInstance, value))
                            {
                                // The message reports both the refused change for this object and
                                // the refused change for the paired point.
                                throw new Exception("Unable to change the object instance from {0} to {1}. ".FormatInvariant(oldValue.Instance, value) + "It is a Hardware Point and its associated non-miscellaneous Control Point or Sensor is unable to change its object instance from {0} to {1}."
                                    .FormatInvariant(associatedControlPointOrSensorObjectInstance, value));
                            }
                        }
                    }
                }
                // Control Point and Sensor updates that are dependent on an associated Hardware Point
                else
                {
                    if (GetDependentHardwarePointObject() is Object associatedHardwarePointObject)
                    {
                        var associatedHardwarePointObjectBacNetClass = associatedHardwarePointObject.BacNetClass;
                        var associatedHardwarePointObjectInstance = associatedHardwarePointObject.Instance;

                        // Same rule as on the hardware point path: a swap is only checked when the
                        // paired instance differs.
                        if (associatedHardwarePointObjectInstance != value)
                        {
                            if (!this.Objects.ReferenceCounts.CanSwap(associatedHardwarePointObjectBacNetClass, associatedHardwarePointObjectInstance, value))
                            {
                                throw new Exception("Unable to change the object instance from {0} to {1}. ".FormatInvariant(oldValue.Instance, value) + "It is a non-miscellaneous Control Point or Sensor and its associated Hardware Point is unable to change its object instance from {0} to {1}."
                                    .FormatInvariant(associatedHardwarePointObjectInstance, value));
                            }
                        }
                    }
                }
                
                // Update reference counts for this abject's object instance change
                this.Objects.ReferenceCounts.Swap(this.BacNetClass, oldValue.Instance, value);

                // Only the instance part is replaced. For example, a class with instance 5 set to
                // 7 keeps its class and becomes instance 7.
                var newValue = new BACoid(oldValue.Id, value);
                
                // This object's instance
                this.Properties[AttributeSet.ObjectIdentifier].AsBACoid().Value = newValue;
                // Keeps the objectid attribute in step with the identifier property.
                this.ObjectApi.Element.Attributes[ObjectIdAttributeName] = value.AsString();

                // Notify interface of change in instance number
                this.updateObjectIdentifierCallback(oldValue, newValue);

                // Update references to this object and all of its children's references
                string reference = this.Reference;
                // The reference is rebuilt from the new identifier: as a device segment when the
                // object is top-level, otherwise as a segment joined onto the unchanged parent
                // reference.
                string parent = Ref.GetParentRef(this.Reference);
                if (parent == null)
                {
                    var instanceRefString = Ref.DeviceBACOidToRefStringSegment(this.Properties[AttributeSet.ObjectIdentifier].AsBACoid().Value);
                    // Descendants are collected with their current references and resolved objects
                    // before this object's reference changes, so each one can be rewritten from
                    // its old reference.
                    var descendants = this.Objects.GetDescendantReferences(reference).Select(x => new { reference = x, obj = this.Objects[x] }).ToArray();

                    this.Reference = instanceRefString;
                    foreach (var descendant in descendants)
                    {
                        // Reparent swaps the old prefix for the new one. For example, a descendant
                        // under the old reference moves to the same path under instanceRefString,
                        // and each assignment fires updateReferenceCallback.
                        descendant.obj.Reference = Ref.Reparent(reference, instanceRefString, descendant.reference);
                    }
                }
                else
                {
                    // Same as the device case, except that the new segment is joined onto the
                    // parent reference.
                    var instanceRefString = Ref.Join(parent, Ref.BACOidToRefStringSegment(this.Properties[AttributeSet.ObjectIdentifier].AsBACoid().Value));
                    var descendants = this.Objects.GetDescendantReferences(reference).Select(x => new { reference = x, obj = this.Objects[x] }).ToArray();

                    this.Reference = instanceRefString;
                    foreach (var descendant in descendants)
                    {
                        // Each descendant keeps its path relative to this object; only the prefix
                        // changes.
                        descendant.obj.Reference = Ref.Reparent(reference, instanceRefString, descendant.reference);
                    }
                }

                // Retrieve dependent hardware point or a control point or sensor
                Object dependentPointObject = null;
                // The paired point is looked up again after the renumbering, and the same lookup
                // rule as the checks above is used.
                if (this.AsHardwarePoint() is HardwarePoint hardwarePoint)
                {
                    dependentPointObject = GetDependentControlPointOrSensorObject();
                }
                else 
                {
                    dependentPointObject = GetDependentHardwarePointObject();
                }
                 
                // Update dependent point's object instance number if any
                if (dependentPointObject != null)
                {
                    // Carries the new instance to the paired point; its own setter then finds this
                    // object already at the value and stops.
                    dependentPointObject.Instance = value;
                }
            }
        }

        /// <summary>
        /// Falls back in order: a non-empty User1, then the ControlMode text, then the Type text,
        /// then an empty string.
        /// </summary>
        public string CoalescedUsername
        {
            get
            {
                if (!string.IsNullOrEmpty(this.Properties[AttributeSet.User1]?.AsString()?.Value))
                {
                    return this.Properties[AttributeSet.User1].AsString().Value;
                }

                if (this.Properties[AttributeSet.ControlMode]?.AsEnum()?.EnumSet is EnumSet enumSet)
                {
                    var enumValue = this.Properties[AttributeSet.ControlMode].AsEnum().Value;
                    // The ControlMode text is skipped only for the ControlMode enum set at member
                    // 0. An enum from any other set on this property is used even at member 0.
                    if (enumSet != EnumSet.ControlMode || enumValue.Member != 0)
                    {
                        return this.Properties[AttributeSet.ControlMode].AsEnum().Text;
                    }
                }

                if (this.Properties[AttributeSet.Type]?.AsEnum() != null)
                {
                    return this.Properties[AttributeSet.Type].AsEnum().Text;
                }
                    
                return string.Empty;
            }
        }

        IEnumerable<SolreTra.Tools.Garvevex.Plugins.Validations.IValidatableObject> SolreTra.Tools.Garvevex.Plugins.Validations.IValidatableObject.Children => this.Children;

        /// <summary>
        /// Same fallback order as CoalescedUsername, but it starts from Description instead of
        /// User1.
        /// </summary>
        public string CoalescedDescription
        {
            get
            {
                string descriptionValue = this.Description;
                if (!string.IsNullOrEmpty(descriptionValue))
                {
                    return descriptionValue;
                }

                if (this.Properties[AttributeSet.ControlMode]?.AsEnum()?.EnumSet is EnumSet enumSet)
                {
                    var ControlModeValue = this.Properties[AttributeSet.ControlMode].AsEnum().Value;
                    if (enumSet != EnumSet.ControlMode || ControlModeValue.Member != 0)
                    {
                        return this.Properties[AttributeSet.ControlMode].AsEnum().Text;
                    }
                }

                if (this.Properties[AttributeSet.Type]?.AsEnum() != null)
                {
                    return this.Properties[AttributeSet.Type].AsEnum().Text;
                }

                return string.Empty;
            }
        }

        public string Description
        {
            get
            {
                // Returns null when the class has no Description property at all, whereas the
                // setter throws in that case.
                var description = this.Properties[AttributeSet.Description];
                if (description == null)
                {
                    return null;
                }

                // The nullable string form is tried before the plain string form; any other type
                // throws.
                if (description.AsNullableString().IsNotNull())
                {
                    return description.AsNullableString().Value;
                }

                if (description.AsString().IsNotNull())
                {
                    return description.AsString().Value;
                }

                throw new UnexpectedClassDataException(
                    "Cannot get the Description for this object. The Description property is expected to be a string or nullable string, but it is of type " +
                    description.GetTypeAsString() + ".");
            }

            set
            {
                var descriptionProperty = this.Properties[AttributeSet.Description];
                if (descriptionProperty == null)
                {
                    throw new Exception(
                        "Cannot set the Description property for this object. The Description property does not exist.");
                }

                if (descriptionProperty.AsNullableString().IsNotNull())
                {
                    descriptionProperty.AsNullableString().Value = value;
                    return;
                }

                if (descriptionProperty.AsString().IsNotNull())
                {
                    // A plain string property cannot store null, so null is written as an empty
                    // string.
                    descriptionProperty.AsString().Value = value ?? "";
                    return;
                }

                throw new UnexpectedClassDataException(
                    "Cannot set the Description for this object. The Description property is expected to be a string or nullable string, but it is of type " +
                    descriptionProperty.GetTypeAsString() + ".");
            }
        }

        IEnumerable<SolreTra.Tools.Garvevex.Plugins.Validations.IValidatableObject> SolreTra.Tools.Garvevex.Plugins.Validations.IValidatableObject.Descendants => this.Descendants;

        SolreTra.Tools.Garvevex.Plugins.Validations.IValidatableObject SolreTra.Tools.Garvevex.Plugins.Validations.IValidatableObject.Parent => this.Parent;

        /// <summary>
        /// Order matters: the owner's callback runs first, then the Objects API delete, and Deleted
        /// is set only if both succeed. On failure the object stays undeleted, and the wrapped
        /// message warns that the application state may be inconsistent.
        /// </summary>
        public void Delete(bool clearReferences = true)
        {
            this.CheckDeleted();
            Helpers.ThrowOnFailure(
                () =>
                    {
                        this.deleteCallback(this);
                        this.ObjectApi.Delete(clearReferences);
                        this.Deleted = true;
                    },
                inner => new Exception($"Unable to delete the object. The application may be in an invalid state.", inner));
        }

        public override string ToString()
        {
            // Does not read Properties, so it still works after deletion.
            return this.Deleted ? "<deleted>" : this.Reference;
        }

        /// <summary>
        /// Failures from the properties come first, followed by any from the owner's callback.
        /// </summary>
        public List<SolreTra.Tools.Validations.Failure> Validate()
        {
            this.CheckDeleted();
            var failures = new List<SolreTra.Tools.Validations.Failure>();
            failures.AddRange(this.Properties.Validate());
            failures.AddRange(this.validateCallback(this));
            return failures;
        }

        private void CheckDeleted()
        {
            ExceptionHandlingExtensions.ThrowOnTrue(this.Deleted, () => new Exception("This object has been deleted and should no longer be used."));
        }

        #region Old Extensions

        /// <summary>
        /// Creates a child under this object through the owning collection.
        /// </summary>
        public Object Add(ClassSet classToCreate)
        {
            return this.Objects.Add(this, classToCreate);
        }

        public Object Add(ClassSet classToCreate, int instanceBase)
        {
            return this.Objects.Add(this, classToCreate, instanceBase);
        }

        #endregion

        #region IValidatableObject

        SolreTra.Tools.Garvevex.Objects.PropertyHandlers.PropertyHandler SolreTra.Tools.Garvevex.Plugins.Validations.IValidatableObject.GetProperty(AttributeSet id)
        {
            // The identifier is refused here because writing it through a handler would skip the
            // reference counts, reference rewrites and paired point updates that the Instance
            // setter performs.
            ExceptionHandlingExtensions.ThrowOnTrue(id == AttributeSet.ObjectIdentifier, () => new Exception($"Unable to retrieve or change the object instance generically. Use the {nameof(Instance)} property instead."));
            return this.Properties[id];
        }

        void SolreTra.Tools.Garvevex.Plugins.Validations.IValidatableObject.Delete()
        {
            // Uses the default, which clears references.
            Delete();
        }

        SolreTra.Tools.Garvevex.Plugins.Validations.IValidatableObject SolreTra.Tools.Garvevex.Plugins.Validations.IValidatableObject.Add(ClassSet classToCreate)
        {
            return this.Add(classToCreate);
        }

        SolreTra.Tools.Garvevex.Plugins.Validations.IValidatableObject SolreTra.Tools.Garvevex.Plugins.Validations.IValidatableObject.Add(ClassSet classToCreate, int instanceBase)
        {
            return this.Add(classToCreate, instanceBase);
        }
        
        #endregion
        
        /// <summary>
        /// A null predicate is passed on unchanged to the Objects API object.
        /// </summary>
        public void SetFromElement(SolreTra.Tools.Garvevex.Objects.Elements.Object objectElement, Func<AttributeSet, bool> propertyPredicate = null)
        {
            this.CheckDeleted();
            this.ObjectApi.SetFromElement(objectElement, propertyPredicate);
        }

        public void SetFromXml(string xml, Func<AttributeSet, bool> propertyPredicate = null)
        {
            this.CheckDeleted();

            // The text is encoded as UTF-8, parsed, and wrapped with no parent and this element's
            // State before the properties are applied.
            using (var stream = new MemoryStream(Encoding.UTF8.GetBytes(xml)))
            {
                var element = XmlProcessor.Read(stream);
                var objectElement = new SolreTra.Tools.Garvevex.Objects.Elements.Object(null, element, this.ObjectApi.Element.State);
                this.ObjectApi.SetFromElement(objectElement, propertyPredicate);
            }
        }

        public SolreTra.Tools.Garvevex.Objects.Elements.Object GetElement(SolreTra.Tools.Garvevex.Objects.Elements.Objects optionalParent = null, bool includeDefaultValues = false)
        {
            // The predicate accepts every property, so nothing is filtered out.
            return this.GetElement(optionalParent, includeDefaultValues, _ => true);
        }

        /// <summary>
        /// Forwards the params array to the overload that keeps only the listed ids.
        /// </summary>
        public SolreTra.Tools.Garvevex.Objects.Elements.Object GetElement(SolreTra.Tools.Garvevex.Objects.Elements.Objects optionalParent, bool includeDefaultValues, params AttributeSet[] propertyIds)
        {
            return this.GetElement(optionalParent, includeDefaultValues, propertyIds.AsEnumerable());
        }

        // return the xml element for this object but remove any of the properties that are not specified
        public SolreTra.Tools.Garvevex.Objects.Elements.Object GetElement(SolreTra.Tools.Garvevex.Objects.Elements.Objects optionalParent, bool includeDefaultValues, IEnumerable<AttributeSet> propertyIds)
        {
            this.CheckDeleted();

            // Every requested id has to exist on the object, otherwise an ArgumentException names
            // the missing one before any export work starts.
            foreach (AttributeSet attributeSet in propertyIds)
            {
                if (this.ObjectApi.Properties[attributeSet] == null)
                {
                    throw new ArgumentException("The property {0} does not exist on this object.".FormatInvariant(attributeSet), nameof(propertyIds));
                }
            }
            
            // The exported element is converted to a node, cleaned by
            // Caf.Cleanup.PruneAndFixObject, and wrapped again with this element's State.
            var objectNode = this.ObjectApi.GetElement(optionalParent, includeDefaultValues).ToNode();
            this.Objects.Caf.Cleanup.PruneAndFixObject(objectNode);
            var result = new SolreTra.Tools.Garvevex.Objects.Elements.Object(null, objectNode, this.ObjectApi.Element.State);

            // Runs backwards so that deleting an item does not shift the items still to be
            // visited. For example, with ids {A} and items [A, B], B at index 1 is deleted and A
            // at index 0 is kept.
            for (var i = result.Items.Count - 1; i >= 0; i--)
            {
                var item = result.Items[i];
                if (item.Id.HasValue)
                {
                    if (propertyIds.Contains(item.Id.Value))
                    {
                        continue;
                    }
                }

                result.Delete((int)item.Id.Value);
            }

            return result;
        }

        /// <summary>
        /// A null predicate keeps every item; otherwise only items whose id the predicate accepts
        /// remain.
        /// </summary>
        public SolreTra.Tools.Garvevex.Objects.Elements.Object GetElement(SolreTra.Tools.Garvevex.Objects.Elements.Objects optionalParent, bool includeDefaultValues, Func<AttributeSet, bool> propertyPredicate)
        {
            this.CheckDeleted();            

            var objectNode = this.ObjectApi.GetElement(optionalParent, includeDefaultValues).ToNode();
            this.Objects.Caf.Cleanup.PruneAndFixObject(objectNode);
            var result = new SolreTra.Tools.Garvevex.Objects.Elements.Object(null, objectNode, this.ObjectApi.Element.State);

            if (propertyPredicate != null)
            {
                // Runs backwards for the same reason as the list-based overload.
                for (var i = result.Items.Count - 1; i >= 0; i--)
                {
                    var item = result.Items[i];
                    if (item.Id.HasValue)
                    {
                        if (propertyPredicate(item.Id.Value))
                        {
                            continue;
                        }
                    }

                    result.Delete((int)item.Id.Value);
                }
            }

            return result;
        }

        public string GetXml(bool includeDefaultValues = false, bool prettyPrint = false)
        {
            // The predicate accepts every property, but any non-property nodes are still removed
            // by the predicate overload.
            return this.GetXml(includeDefaultValues, prettyPrint, _ => true);
        }

        public string GetXml(bool includeDefaultValues, bool prettyPrint, params AttributeSet[] propertyIds)
        {
            return this.GetXml(includeDefaultValues, prettyPrint, propertyIds.AsEnumerable());
        }

        // get the xml for this object but remove any of the properties that are not specified
        public string GetXml(bool includeDefaultValues, bool prettyPrint, IEnumerable<AttributeSet> propertyIds)
        {
            // Missing ids are rejected before any XML is produced.
            this.CheckDeleted();

            foreach (AttributeSet attributeSet in propertyIds)
            {
                if (this.ObjectApi.Properties[attributeSet] == null)
                {
                    throw new ArgumentException("The property {0} does not exist on this object.".FormatInvariant(attributeSet), nameof(propertyIds));
                }
            }

            using (var stream = new MemoryStream())
            {
                var objectNode = this.ObjectApi.GetElement(null, includeDefaultValues).ToNode();
                this.Objects.Caf.Cleanup.PruneAndFixObject(objectNode);
                // Runs backwards over the node's content. Nodes that are not properties are
                // removed too, so the output holds only the requested property nodes.
                for (var i = objectNode.Content.Count - 1; i >= 0; i--)
                {
                    var node = objectNode.Content[i];
                    if (node.Name == "property")
                    {
                        // The id attribute text is read as an int, narrowed to ushort and cast to
                        // AttributeSet.
                        AttributeSet attributeSet = (AttributeSet)(ushort)node.Attributes["id"].ToInt32();
                        if (!propertyIds.Contains(attributeSet))
                        {
                            objectNode.Content.Delete(i);
                        }
                    }
                    else
                    {
                        objectNode.Content.Delete(i);
                    }
                }

                // Written with the reversed namespace prefix table and decoded back from UTF-8.
                XmlProcessor.Write(objectNode, stream, DomConstants.NamespacePrefixes.Reverse, prettyPrint);

                return Encoding.UTF8.GetString(stream.ToArray());
            }
        }

        public string GetXml(bool includeDefaultValues, bool prettyPrint, Func<AttributeSet, bool> propertyPredicate)
        {
            this.CheckDeleted();

            using (var stream = new MemoryStream())
            {
                var objectNode = this.ObjectApi.GetElement(null, includeDefaultValues).ToNode();
                this.Objects.Caf.Cleanup.PruneAndFixObject(objectNode);
                // With a null predicate nothing is removed, including nodes that are not
                // properties. A predicate removes every non-property node as well as each rejected
                // property.
                if (propertyPredicate != null)
                {
                    for (var i = objectNode.Content.Count - 1; i >= 0; i--)
                    {
                        var node = objectNode.Content[i];
                        if (node.Name == "property")
                        {
                            AttributeSet attributeSet = (AttributeSet)(ushort)node.Attributes["id"].ToInt32();
                            if (!propertyPredicate(attributeSet))
                            {
                                objectNode.Content.Delete(i);
                            }
                        }
                        else
                        {
                            objectNode.Content.Delete(i);
                        }
                    }
                }

                XmlProcessor.Write(objectNode, stream, DomConstants.NamespacePrefixes.Reverse, prettyPrint);

                return Encoding.UTF8.GetString(stream.ToArray());
            }
        }

        internal bool Prune()
        {
            // Delegates to the Objects API object and passes its result through.
            return this.ObjectApi.Prune();
        }

        internal void SetDefaultsForAttributeAssociatedObjects()
        {
            // Acts only when the class has a numeric category attribute, the object has a parent,
            // and its Type property is an enum. The Type member number is read as the id of a
            // property on the parent's class.
            if (this.Class.Attributes.TryGetValue("category", out var data))
            {
                if (int.TryParse(data, out var categoryValue))
                {
                    if (this.Parent != null)
                    {
                        if (this.Properties[AttributeSet.Type]?.AsEnum() is EnumerationPropertyHandler enumProperty)
                        {
                            var attributeId = (AttributeSet)enumProperty.Value.Member;

                            switch (categoryValue)
                            {
                                // 11 = Limit od DPT category
                                case 11:
                                    // Applies only when the parent's property is an input. The
                                    // limit is taken from that property's class default when it is
                                    // a ClassDataElement; otherwise the innermost text of the
                                    // current limit is set to "0".
                                    var limitProperty = this.Parent.Class.GetProperties().Where(p => p.Id.Value == attributeId).FirstOrDefault();
                                    if (limitProperty.Input == true)
                                    {
                                        var def = (limitProperty.DefaultValue as ClassDataElement)?.ToNode();
                                        if (def != null)
                                        {
                                            var newLimit = this.Objects.Caf.ObjectsState.ObjectFactory.Create(null, def, this.Objects.Caf.ObjectsState);
                                            this.Properties[AttributeSet.DptLimitFunction].SetElement(newLimit.ToNode());
                                        }
                                        else
                                        {
                                            var limitValue = this.Properties[AttributeSet.DptLimitFunction].GetElement().ToNode();
                                            SetLimitDefaultValue(limitValue);
                                            this.Properties[AttributeSet.DptLimitFunction].SetElement(limitValue);
                                        }
                                    }

                                    break;

                                // 12 = setpoint of ALM category
                                case 12:
                                    // Same steps as the limit case, but gated on KeyAttribute and
                                    // applied to the alarm setpoint property.
                                    var setpointProperty = this.Parent.Class.GetProperties().Where(p => p.Id.Value == attributeId).FirstOrDefault();
                                    if (setpointProperty.KeyAttribute == true)
                                    {
                                        var def = (setpointProperty.DefaultValue as ClassDataElement)?.ToNode();
                                        if (def != null)
                                        {
                                            var newSetpoint = this.Objects.Caf.ObjectsState.ObjectFactory.Create(null, def, this.Objects.Caf.ObjectsState);
                                            this.Properties[AttributeSet.AlarmFunctionSetpoint].SetElement(newSetpoint.ToNode());
                                        }
                                        else
                                        {
                                            var setpointValue = this.Properties[AttributeSet.AlarmFunctionSetpoint].GetElement().ToNode();
                                            SetSetpointDefaultValue(setpointValue);
                                            this.Properties[AttributeSet.AlarmFunctionSetpoint].SetElement(setpointValue);
                                        }
                                    }

                                    break;
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Picks the first mapped control point that is not miscellaneous and assigns its Object to
        /// result, which is null when there is none; the return value says whether one was found.
        /// </summary>
        internal static bool AssociatedControlPoint(HardwarePoint point, out Object result) => 
            (result = point.MappedControlPoints.FirstOrDefault(cp => !cp.IsMiscellaneousControlPoint)?.Object) != null;

        /// <summary>
        /// Same as AssociatedControlPoint, but for mapped sensors.
        /// </summary>
        internal static bool AssociatedSensor(HardwarePoint point, out Object result) => 
            (result = point.MappedSensors.FirstOrDefault(s => !s.IsMiscellaneousSensor)?.Object) != null;
        
        /// <summary>
        /// Returns the hardware point of a non-miscellaneous control point block or sensor block,
        /// with the control point checked first. Objects that are not blocks, and miscellaneous
        /// points, give null.
        /// </summary>
        private Object GetDependentHardwarePointObject()
        {
            Block block = this.AsBlock();
            var controlPointBlock = block?.AsControlPointPrimitive();
            var sensorBlock = block?.AsSensorPrimitive();
            Object hardwarePoint = null;

            if (controlPointBlock != null && !controlPointBlock.IsMiscellaneousControlPoint)
            {
                hardwarePoint = controlPointBlock.HardwarePoint?.Object;
            }
            else if (sensorBlock != null && !sensorBlock.IsMiscellaneousSensor)
            {
                hardwarePoint = sensorBlock.HardwarePoint?.Object;
            }
            return hardwarePoint;
        }
        
        /// <summary>
        /// Descends through the first child while a node has no text, then sets the first text
        /// found to "0". For example, a wrapper node whose first child holds "5" ends up with that
        /// child holding "0".
        /// </summary>
        internal static void SetLimitDefaultValue(DomNode node)
        {
            if (node.Content.Text == null)
            {
                SetLimitDefaultValue(node.Content.First());                
            }
            else
            {
                node.Content.Text = "0";
            }
        }

        /// <summary>
        /// Same descent as SetLimitDefaultValue, used for the alarm setpoint value.
        /// </summary>
        internal static void SetSetpointDefaultValue(DomNode node)
        {
            if (node.Content.Text == null)
            {
                SetSetpointDefaultValue(node.Content.First());
            }
            else
            {
                node.Content.Text = "0";
            }
        }
    }
}
