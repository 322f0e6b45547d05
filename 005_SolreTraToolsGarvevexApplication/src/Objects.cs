namespace SolreTra.Tools.Garvevex.Applications.Controllers
{
  using System;
  using System.Collections;
  using System.Collections.Generic;
  using System.Linq;
  using Garvevex.Objects;
  using Elements = Garvevex.Objects.Elements;
  using Garvevex.Classes;
  using Garvevex.Constants;
  using Garvevex.Objects.Global;
  using Tools.Useful.DataStructures;
  using Tools.Useful.Extensions;
  using Tools.Useful.Extensions.Exceptions;
  using Validations;
  using Plugins.Validations;

  /// <summary>
  /// The list of objects on the controller/device.
  /// </summary>
  public class Objects : IEnumerable<Object>, IValidatable, IObjects
  {
    /// <summary>
    /// Attribute names are created once and shared; they carry no namespace, so they match plain
    /// "classid" and "classVersion" attributes.
    /// </summary>
    private static readonly DomName ClassIdAttributeName =
      DomNamespace.None.GetName("classid");

    private static readonly DomName ClassVersionAttributeName =
      DomNamespace.None.GetName("classVersion");

    private Action<string, string> updateReferenceCallback;
    private Action<BACoid,BACoid> updateObjectIdentifierCallback;
    private Action<Object> deleteCallback;
    private Func<Object, List<Failure>> validateCallback;

    /// <summary>
    /// The callbacks are bound before any Object is built, because every object receives them in
    /// its constructor and reports renames, renumbering, deletion and validation back through them.
    /// </summary>
    internal Objects(Caf caf, Elements.Objects objectsElement, Garvevex.Classes.Classes classdata, ValidationsManager validations, State globalState)
    {
      this.Caf = caf;
      this.updateReferenceCallback = this.UpdateReference;
      this.updateObjectIdentifierCallback = this.UpdateObjectIdentifier;
      this.deleteCallback = this.Delete;
      this.validateCallback = this.ValidateObjectCallback;

      this.Element = objectsElement;
      this.Classes = classdata;
      this.Validations = validations;
      this.ObjectApiGlobalState = globalState;
      this.Element.Items.ForEach(objElement =>
      {
        var o = new Object(this, objElement, this.Classes, this.ObjectApiGlobalState, this.updateReferenceCallback, this.updateObjectIdentifierCallback, this.deleteCallback, this.validateCallback);
        // Each loaded object claims its class and instance pair, so later Add calls never hand out
        // a number that is already in use.
        this.ReferenceCounts.Take(o.BacNetClass, o.Instance);
        this.Children.Add(o);
        // Every object is indexed four ways: the child list, the segment map, the identifier map
        // and the reference tree. Add, Delete and the update callbacks must keep all four in step.
        this.ObjectsByReferenceSegment[Ref.GetObjectReferenceSegment(o.Reference)] = o;
        this.ObjectsByBACoid[o.ObjectIdentifier] = o;
        this.ReferenceTree.Add(o.Reference);
      });
    }

    private Elements.Objects Element { get; }
    private Garvevex.Classes.Classes Classes { get; set; }
    private ValidationsManager Validations { get; set; }
    private State ObjectApiGlobalState { get; set; }
    public Caf Caf { get; private set; }

    private Dictionary<string, Object> ObjectsByReferenceSegment { get; set; } =
      new Dictionary<string, Object>();

    private Dictionary<BACoid, Object> ObjectsByBACoid { get; set; } = new Dictionary<BACoid, Object>();
    private RefTree ReferenceTree { get; set; } = new RefTree();

    internal ReferenceCounter ReferenceCounts { get; private set; } = new ReferenceCounter();

    internal Tools.Useful.Collections.OneToOneDictionary<Object, SequenceGraph> DiagramGraphs { get; } =
      new Tools.Useful.Collections.OneToOneDictionary<Object, SequenceGraph>(null, null);

    private List<Object> Children { get; set; } = new List<Object>();

    /// <summary>
    /// Get the element for the objects
    /// </summary>
    /// <param name="includeDefaultValues">Determines if the XML will provide default values if not explicit.</param>
    /// <returns>The element for the objects.</returns>
    public Elements.Objects GetElement(bool includeDefaultValues = false)
    {
      var o = new Elements.Objects(this.ObjectApiGlobalState);
      foreach (var child in this)
      {
        child.GetElement(o, includeDefaultValues);
      }

      return o;
    }

    internal IEnumerable<string> GetChildrenReferences(string reference)
    {
      return this.ReferenceTree.GetChildren(reference).ToArray();
    }

    internal IEnumerable<Object> GetChildrenWithoutReferenceVerification(string reference)
    {
      var refSegment = Ref.GetObjectReferenceSegment(reference);
      return this.ReferenceTree.GetChildrenReferenceSegments(refSegment)
        .Select(s => this.ObjectsByReferenceSegment[s]);
    }

    internal IEnumerable<string> GetDescendantReferences(string reference)
    {
      return this.ReferenceTree.GetDescendants(reference);
    }

    /// <summary>
    /// Get an object by the full network path reference.
    /// </summary>
    /// <param name="reference"></param>
    /// <returns></returns>
    public Object this[string reference]
    {
      get
      {
        reference.ThrowOnNullArgument("reference");
        // A reference counts as present only if the full path is in the tree, even when its last
        // segment matches some object in the segment map.
        if (!this.ReferenceTree.Contains(reference)) return null;
        var refSegment = Ref.GetObjectReferenceSegment(reference);
        return this.ObjectsByReferenceSegment.ContainsKey(refSegment)
          ? this.ObjectsByReferenceSegment[refSegment]
          : null;
      }
    }

    /// <summary>
    /// Get an object by a reference.
    /// </summary>
    /// <param name="reference"></param>
    /// <returns></returns>
    public Object this[Reference reference]
    {
      get
      {
        switch (reference.Format)
        {
          case ReferenceFormat.FullyQualified:
            return this[reference.AsFullyQualifiedReference().Value];
          case ReferenceFormat.BACoid:
            return this[reference.AsBACoidReference().Value];
          default:
            // Any other reference format returns null rather than throwing.
            return null;
        }
      }
    }

    IValidatableObject IObjects.this[string reference] => this[reference];

    /// <summary>
    /// Get an object by the device BAC-oid
    /// </summary>
    /// <param name="bacOid"></param>
    /// <returns></returns>
    public Object this[BACoid bacOid] => this.ObjectsByBACoid.ContainsKey(bacOid)
      ? this.ObjectsByBACoid[bacOid]
      : null;

    IValidatableObject IObjects.this[BACoid bacOid] => this[bacOid];

    /// <summary>
    /// Add an object to the list of objects using the next available instance of the specified type.
    /// </summary>
    /// <param name="parent">The parent of the object.</param>
    /// <param name="classToCreate">The type of object to create.</param>
    /// <returns>The object that was created.</returns>
    public Object Add(Object parent, ClassSet classToCreate)
    {
      var objClass = this.Classes.GetClass(classToCreate);
      // The BACnet class id, when the class defines one, decides the instance numbering; otherwise
      // the requested class is used, so classes that share one BACnet id share one number space.
      var classdata = objClass.BacNetClassId ?? classToCreate;
      var objElement = new Elements.Object(this.Element, this.ObjectApiGlobalState);
      objElement.Attributes[ClassIdAttributeName] = classToCreate.AsString();
      objElement.Attributes[ClassVersionAttributeName] = objClass.ClassVersion?.AsString();
      // The next free instance is taken for the numbering class chosen above, and the new element
      // is appended to the XML only after every index has been updated.
      var o = new Object(this, parent, objElement, this.Classes, classdata, this.ReferenceCounts.GetNextInstance(classdata), this.ObjectApiGlobalState, this.updateReferenceCallback, this.updateObjectIdentifierCallback, this.deleteCallback, this.validateCallback);
      this.Children.Add(o);
      this.ObjectsByReferenceSegment[Ref.GetObjectReferenceSegment(o.Reference)] = o;
      this.ObjectsByBACoid[o.ObjectIdentifier] = o;
      this.ReferenceTree.Add(o.Reference);
      this.Element.Items.Add(objElement);
      return o;
    }

    /// <summary>
    /// Add an object to the list of objects using the next available instance of the specified type starting with a specific value.
    /// </summary>
    /// <param name="parent">The parent of the object.</param>
    /// <param name="classToCreate">The type of object to create.</param>
    /// <param name="instanceBase">The starting point for the next available instance. This value is used as a minimum during the
    /// determination of the 'next available instance'.</param>
    /// <returns>The object that was created.</returns>
    public Object Add(Object parent, ClassSet classToCreate, int instanceBase)
    {
      var objClass = this.Classes.GetClass(classToCreate);
      var classdata = objClass.BacNetClassId ?? classToCreate;
      var objElement = new Elements.Object(this.Element, this.ObjectApiGlobalState);
      objElement.Attributes[ClassIdAttributeName] = classToCreate.AsString();
      objElement.Attributes[ClassVersionAttributeName] = objClass.ClassVersion?.AsString();
      var o = new Object(this, parent, objElement, this.Classes, classdata,
        this.ReferenceCounts.GetNextInstance(classdata, instanceBase), this.ObjectApiGlobalState, this.updateReferenceCallback,
        this.updateObjectIdentifierCallback,
        this.deleteCallback,
        this.validateCallback);
      this.Children.Add(o);
      this.ObjectsByReferenceSegment[Ref.GetObjectReferenceSegment(o.Reference)] = o;
      this.ObjectsByBACoid[o.ObjectIdentifier] = o;
      this.ReferenceTree.Add(o.Reference);
      this.Element.Items.Add(objElement);
      return o;
    }

    /// <summary>
    /// Get the next instance based on the list of provided types.
    /// </summary>
    /// <param name="classes">The types to base the next instance on.</param>
    /// <returns>The next available instance.</returns>
    public int GetNextCommonInstance(params ClassSet[] classes)
    {
      // Each requested class is mapped to its numbering class first, so the common instance is
      // free in every number space that will actually be used.
      var classIds = new ClassSet[classes.Length];
      for (var i = 0; i < classes.Length; i++)
      {
        var objClass = this.Classes.GetClass(classes[i]);
        classIds[i] = objClass.BacNetClassId ?? classes[i];
      }

      return this.ReferenceCounts.GetNextCommonInstance(classIds);
    }

    /// <summary>
    /// Determines if an object is available based on the type and instance.
    /// </summary>
    /// <param name="classId">The type of object.</param>
    /// <param name="instance">The instance of the object type.</param>
    /// <returns>True if there is not an instance already defined for the type of object; false otherwise.</returns>
    public bool CheckInstanceAvailable(ClassSet classId, int instance)
    {
      var classdata = this.Classes.GetClass(classId).BacNetClassId ?? classId;
      return this.ReferenceCounts.CanTake(classdata, instance);
    }

    private void UpdateReference(string oldReference, string newReference)
    {
      // A rename that keeps the same reference changes nothing, so return before touching the
      // tree, the segment map or the global state.
      if (oldReference == newReference) return;
      // The tree is moved only when the new reference is not already present; otherwise the
      // existing tree entry stays as it is and only the segment map and global state are updated.
      if (!this.ReferenceTree.Contains(newReference))
      {
        this.ReferenceTree.Move(oldReference, newReference);
      }

      var oldRefSegment = Ref.GetObjectReferenceSegment(oldReference);
      var newRefSegment = Ref.GetObjectReferenceSegment(newReference);
      // Two references can share the same object segment, for example when only the path above the
      // object changes; the segment map is then already correct and moving the entry would remove
      // it.
      if (oldRefSegment != newRefSegment)
      {
        // Copy before removing: the entry must be read under the old key before that key is
        // dropped.
        this.ObjectsByReferenceSegment[newRefSegment] = this.ObjectsByReferenceSegment[oldRefSegment];
        this.ObjectsByReferenceSegment.Remove(oldRefSegment);
      }

      this.ObjectApiGlobalState.UpdateReference(oldReference, newReference);
    }

    private void UpdateObjectIdentifier(BACoid oldBACoid, BACoid newBACoid)
    {
      // Throws if the old identifier is not in the map; callers must pass the identifier the
      // object was registered under.
      this.ObjectsByBACoid[newBACoid] = this.ObjectsByBACoid[oldBACoid];
      this.ObjectsByBACoid.Remove(oldBACoid);
      this.ObjectApiGlobalState.UpdateBACOid(oldBACoid, newBACoid);
    }

    /// <summary>
    /// Get an enumerator of the objects
    /// </summary>
    /// <returns></returns>
    public IEnumerator<Object> GetEnumerator()
    {
      return this.Children.GetEnumerator();
    }

    IEnumerator IEnumerable.GetEnumerator()
    {
      return this.Children.GetEnumerator();
    }

    /// <summary>
    /// Determines if the Objects is in a valid state.
    /// </summary>
    /// <returns>Returns a list of failures</returns>
    public List<Failure> Validate()
    {
      return this.Children.SelectMany(c => c.Validate())
        .ToList();
    }

    private void Delete(Object obj)
    {
      var reference = obj.Reference;
      // Copy the children first, because deleting a child calls back into this class and changes
      // the collections being walked.
      foreach (var child in obj.Children.ToList())
      {
        child.Delete(true);
      }

      // The reference is read before the children are deleted, so the tree, segment map and
      // identifier map are cleared with the value the object was registered under.
      this.ReferenceTree.Remove(reference);
      this.ObjectsByReferenceSegment.Remove(Ref.GetObjectReferenceSegment(reference));
      this.ObjectsByBACoid.Remove(obj.ObjectIdentifier);
      // Releasing the class and instance pair frees that instance number for later calls to
      // GetNextInstance and CanTake.
      this.ReferenceCounts.Release(obj.BacNetClass, obj.Instance);
      this.Children.Remove(obj);
      this.DiagramGraphs.Keys.Remove(obj);
    }

    public Object DeviceObject
    {
      get
      {
        // The object at reference "8-1" is preferred as the device; failing that, the first root
        // reference is used, and an empty tree gives null.
        var device = this.ReferenceTree.RootReferences.FirstOrDefault(o => o == "8-1");
        if (device == null) device = this.ReferenceTree.RootReferences.FirstOrDefault();
        return device != null ? this[device] : null;
      }
    }

    private List<Failure> ValidateObjectCallback(Object obj)
    {
      var failures = new List<Failure>();
      // Only validations registered for the object's class id are run; a class with none yields an
      // empty list.
      foreach (var validation in this.Validations.GetValidations(obj.ClassId))
      {
        failures.AddRange(validation(obj));
      }

      return failures;
    }
  }
}
