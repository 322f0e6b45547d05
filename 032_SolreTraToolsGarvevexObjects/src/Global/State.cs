using System;
using System.Collections.Generic;
using System.Linq;

using SolreTra.Tools.Garvevex.Classes;
using SolreTra.Tools.Garvevex.Classes.Elements;
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Garvevex.Objects.Elements;
using SolreTra.Tools.Garvevex.Objects.PropertyHandlers;
using SolreTra.Tools.Garvevex.Objects.Text;
using SolreTra.Tools.Garvevex.Objects.UndoRedo;
using SolreTra.Tools.Translations;
using SolreTra.Tools.Useful;
using SolreTra.Tools.Useful.Extensions;
using SolreTra.Tools.Validations;

namespace SolreTra.Tools.Garvevex.Objects.Global
{

    /// <summary>
    /// For each BACnet object, it's important to note that a State object needs created. This classes holds 
    /// all of the major common objects seen throughout the common libraries (i.e. <see cref="T:SolreTra.Tools.Garvevex.Objects.UndoRedo.UndoStack"/>, <see cref="T:SolreTra.Tools.Garvevex.Objects.PropertyHandlers.PropertyHandlerFactory"/>, <see cref="T:SolreTra.Tools.Garvevex.Objects.Text.StringResources"/>, and <see cref="T:SolreTra.Tools.Garvevex.Objects.Elements.ObjectElementFactory."/>.
    /// </summary>
    public class State
    {
        /// <summary>
        /// Gets the undo redo object that stores all of the objects changes.
        /// </summary>
        public UndoStack UndoRedo { get; private set; }

        /// <summary>
        /// Gets the object that constructs <see cref="T:SolreTra.Tools.Garvevex.Objects.PropertyHandlers.PropertyHandler"/> objects. 
        /// If any changes are needed in the construction of handlers, they would occur inside of the <see cref="T:SolreTra.Tools.Garvevex.Objects.PropertyHandlers.PropertyHandlerFactory"/> class.
        /// </summary>
        public PropertyHandlerFactory HandlerFactory { get; private set; }

        /// <summary>
        /// Gets the object that stores the resources and string objects. This is what should be passed in if the user would like to hook in to any different sources for instance.
        /// </summary>
        public StringResources Strings { get; private set; }

        /// <summary>
        /// Gets the object element factory that is responsible for creating the node to object objects like arrays, values, objects, and the rest of the elements seen in the <see cref="N:SolreTra.Tools.Garvevex.Objects.Elements"/> namespace.
        /// </summary>
        public ObjectElementFactory ObjectFactory { get; private set; }

        /// <summary>
        /// Gets an object mapping that correlates object elements (i.e. <see cref="T:SolreTra.Tools.Garvevex.Objects.Elements.Object"/> or <see cref="T:SolreTra.Tools.Garvevex.Objects.Elements.ValueObject"/>) to <see cref="T:SolreTra.Tools.Garvevex.Objects.Global.Object"/>.
        /// </summary>
        public ObjectMapping<Elements.Object> ElementToObjectMapping { get; private set; }

        /// <summary>
        /// This may be null, because the constructor's translation source parameter defaults to
        /// null.
        /// </summary>
        public ITranslationSource Translation { get; set; }

        /// <summary>
        /// Gets or sets the class data.
        /// </summary>
        public Classes.Classes ClassData { get; set; }

        /// <summary>
        /// Gets the property validation action that can be assigned to validate properties. Default is it does nothing
        /// </summary>
        public Func<PropertyHandler, AttributeSet, List<Failure>> PropertyValidationCallback { get; private set; }

        /// <summary>
        /// Gets the function callback that lets you populate an enum set from a graphql path
        /// </summary>
        public Func<PropertyHandlerChain,Func<PropertyHandler,int?>> EnumSetFuncCallback { get; private set; }

        /// <summary>
        /// Kept private. Callers reach references only through the wrapper methods below, which
        /// convert strings and BACoids into Reference keys.
        /// </summary>
        ReferenceManager ReferenceManager { get; set; }

        /// <summary>
        /// Initializes a new instance of the <see cref="T:SolreTra.Tools.Garvevex.Objects.Global.State"/> class.
        /// </summary>
        /// <param name="classData">Descriptions of the various BACnet objects.</param>
        /// <param name="translationSource">An object that will contain all language translations for the program.</param>
        /// <param name="propertyValidationCallback">Callback used to get the validity warnings for individual properties</param>
        public State(Classes.Classes classData, ITranslationSource translationSource = null, Func<PropertyHandler, AttributeSet, List<Failure>> propertyValidationCallback = null,Func<PropertyHandlerChain,Func<PropertyHandler,int?>> enumSetFuncCallback = null)
        {
            // The reference manager is created before anything else, and it keeps this State to
            // reach ClassData when objects are deleted.
            this.ReferenceManager = new ReferenceManager(this);
            ClassData = classData;

            Translation = translationSource;

            // Setup the undo stack
            this.UndoRedo = new UndoStack(this);
            
            // Build the handler factory
            HandlerFactory = new PropertyHandlerFactory();

            // Load the strings
            Strings = new StringResources();
            // The default resources are always registered first, so strings resolve even when no
            // other source is added.
            Strings.AddSource(new DefaultStringResourcesSource());
                        
            // Build up the object factory
            ObjectFactory = new ObjectElementFactory();

            // Objects are keyed by their Element, which ties each element to its owning Object.
            ElementToObjectMapping = new ObjectMapping<Elements.Object>(go => go.Element);
            this.PropertyValidationCallback = propertyValidationCallback;
            if (this.PropertyValidationCallback == null)
            {
                // Without a callback, validation always reports no failures.
                this.PropertyValidationCallback = (ph, attr) => { return new List<Failure>(0); };
            }

            this.EnumSetFuncCallback = enumSetFuncCallback;
            if (this.EnumSetFuncCallback == null)
            {
                // Without a callback, every chain produces a function that returns null for every
                // handler.
                this.EnumSetFuncCallback = (chain) => (ph) => null;
            }
        }

        /// <summary>
        /// Adds into mapping.
        /// </summary>
        /// <param name="newObject">The new object.</param>
        public void AddObject(Object newObject)
        {
            ElementToObjectMapping.Add(newObject);
        }

        /// <summary>
        /// Removes from mapping.
        /// </summary>
        /// <param name="obj">The obj.</param>
        /// <param name="clearReferences">bool to clear Object Reference pointers</param>
        public void RemoveObject(Object obj, bool clearReferences)
        {
            // The object is removed from the mapping before its references are cleared, and this
            // throws if the object was never added. Passing false keeps every property pointing at
            // the deleted object untouched.
            ElementToObjectMapping.Remove(obj);
            if(clearReferences)
                ReferenceManager.Delete(obj);
        }

        /// <summary>
        /// Update the reference map.
        /// </summary>
        /// <param name="oldReference">The old reference.</param>
        /// <param name="newReference">The new reference.</param>
        public void UpdateReference(string oldReference, string newReference)
        {
            // A null string becomes a null Reference. A null old value makes the manager do
            // nothing, while a null new value is passed on to each handler.
            ReferenceManager.UpdateReference(
                oldReference == null ? null : new FullyQualifiedReference(oldReference),
                newReference == null ? null : new FullyQualifiedReference(newReference));
        }

        /// <summary>
        /// Update the BAC oid map.
        /// </summary>
        /// <param name="oldBacOid">The old BAC oid.</param>
        /// <param name="newBacOid">The new BAC oid.</param>
        public void UpdateBACOid(BACoid? oldBacOid, BACoid? newBacOid)
        {
            // When the old BACoid has no value, nothing is updated.
            ReferenceManager.UpdateReference(
                oldBacOid.HasValue ? new BACoidReference(oldBacOid.Value) : null, 
                newBacOid.HasValue ? new BACoidReference(newBacOid.Value) : null);
        }

        /// <summary>
        /// Notifies the manager that a reference handler's value changed.
        /// </summary>
        public void NotifyReferencePropertyHandlerValueChanged(IReferenceProperty handler, Reference oldValue)
        {
            ReferenceManager.OnPropertyValueSet(handler, oldValue);
        }

        /// <summary>
        /// Notifies the manager that a reference handler was deleted.
        /// </summary>
        public void UnregisterPropertyHandler(IReferenceProperty handler, Reference reference)
        {
            this.ReferenceManager.RemoveHandler(handler, reference);
        }

        /// <summary>
        /// Gets the properties that are pointing to a specified object. Implemented to allow for quick 
        /// updates without needing to itterate over the entire list.
        /// </summary>
        public IEnumerable<PropertyHandler> GetPropertiesPointingToReference(string reference)
        {
            // The cast assumes every registered IReferenceProperty is also a PropertyHandler. The
            // sequence is lazy and is evaluated only when enumerated.
            return this.ReferenceManager
                .GetHandlersPointingToReference(new FullyQualifiedReference(reference))
                .Cast<PropertyHandler>();
        }

        /// <summary>
        /// Gets the properties that are pointing to a specified object. Implemented to allow for quick 
        /// updates without needing to itterate over the entire list.
        /// </summary>
        public IEnumerable<PropertyHandler> GetPropertiesPointingToBacOid(BACoid bacoid)
        {
            return this.ReferenceManager.
                GetHandlersPointingToReference(new BACoidReference(bacoid))
                .Cast<PropertyHandler>();
        }
    }
}
