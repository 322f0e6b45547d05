/*
 * Defines the signatures that validation methods are bound to and the object view they receive. An
 * object check gets only the object; a property check also gets the handler for one attribute.
 * Objects can be looked up by reference string or by BACoid through IObjects, can reach their
 * parent, children and descendants, can add or delete objects and can change their instance
 * number.
 */
using System.Collections.Generic;
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Garvevex.Objects;
using SolreTra.Tools.Garvevex.Objects.PropertyHandlers;
using SolreTra.Tools.Validations;

namespace SolreTra.Tools.Garvevex.Plugins.Validations
{
    public delegate List<Failure> ValidateObjectDelegate(IValidatableObject obj);
    public delegate List<Failure> ValidatePropertyDelegate(IValidatableObject obj, PropertyHandler propertyHandler);
    
    public interface IObjects
    {
        IValidatableObject this[string reference] { get; }
        IValidatableObject this[BACoid bacOid] { get; }
    }

    public interface IValidatableObject
    {
        IObjects Objects { get; }
        bool Deleted { get; }
        BACoid ObjectIdentifier { get; }
        ClassSet ClassId { get; }
        ClassSet BacNetClass { get; }
        Classes.Elements.ObjectClass Class { get; }
        IEnumerable<IValidatableObject> Children { get; }
        IEnumerable<IValidatableObject> Descendants { get; }
        PropertyHandler GetProperty(AttributeSet id);
        string Reference { get; }
        IValidatableObject Parent { get; }
        void Delete();
        IValidatableObject Add(ClassSet classToCreate);
        IValidatableObject Add(ClassSet classToCreate, int instanceBase);
        int Instance { get; set; }
    }
}
