/*
 * Maps a nullable enumeration value to and from an Enum object element whose content is an
 * unsigned 16-bit member number. At construction each handler links itself and all its ancestor
 * handlers into a chain and gets an enum-set callback for that chain from the shared State. The
 * enum set is resolved in this order: the callback when there is no Property, the property's fixed
 * set, a sibling set property on the enclosing Object element, or that sibling's class default.
 * Once resolved, the set is written as a "set" attribute on elements and used for validation
 * against State.Translation and for display text.
 */
namespace SolreTra.Tools.Garvevex.Objects.PropertyHandlers
{
  #region Using Directives

  using Global;
  using SolreTra.Tools.Garvevex.Classes.Elements;
  using SolreTra.Tools.Garvevex.Constants;
  using SolreTra.Tools.Garvevex.Objects.Elements;
  using SolreTra.Tools.Useful;
  using SolreTra.Tools.Useful.Extensions;
  using SolreTra.Tools.Validations;
  using System;
  using System.Collections.Generic;
  using System.Globalization;
  using System.Linq;
  using IValue = SolreTra.Tools.Garvevex.Classes.Elements.IValue;
  using Enum = SolreTra.Tools.Garvevex.Objects.Enum;
  using Boolean = System.Boolean;
  using String = System.String;

  #endregion
  public class NullableEnumerationPropertyHandler : NullableGenericPropertyHandler<Nullable<Enum>, SolreTra.Tools.Garvevex.Objects.Elements.Enum, SolreTra.Tools.Garvevex.Classes.Elements.EnumerationProperty>
  {
    #region Properties
    /// <summary>
    /// Returns a set number or null for a handler. It is consulted only when Property is null.
    /// </summary>
    private Func<PropertyHandler, Int32?> EnumSetCallback { get; set; }
    /// <summary>
    /// Set by ValueToElementState when a non-null value is converted while the set cannot yet be
    /// resolved. Both constructors check it after EnumSetCallback is assigned and then add the
    /// "set" attribute to the stored element.
    /// </summary>
    private Boolean EnumSetRequiresUpdate { get; set; }
    #endregion

    #region Constructor
    public NullableEnumerationPropertyHandler
      (
        PropertyHandler parentHandler,
        IProperty property,
        Int32 indexer,
        IValueContainer objectValue,
        Func<Int32, IValue> defaultElementFunc,
        State state
      )
      : base(parentHandler, property, indexer, objectValue, i =>
      {
        // The default element is read as a class-level Enum and its content is parsed as a UInt16
        // member. A missing or non-Enum default gives a null value.
        var p = defaultElementFunc(i).As<SolreTra.Tools.Garvevex.Classes.Elements.Enum>();
        if (p == null) return null;
        return new Enum(p.Content.ToUInt16());
      }, state)
    {
      {
        // Walks up the ParentHandler links and appends each ancestor through ChainParent, so the
        // callback sees the whole path from this handler to the root.
        var handler = parentHandler;
        var chain = new PropertyHandlerChain(this);
        var prev = chain;
        while (handler is not null)
        {
          prev = prev.ChainParent(handler);
          handler = handler.ParentHandler;
        }
        // Must come before the set-attribute patch below, because without a Property the set can
        // only be resolved through this callback.
        this.EnumSetCallback = state.EnumSetFuncCallback(chain);
        if (this.EnumSetRequiresUpdate && this.ValueContainer.Contains(this.Indexer))
        {
          var V = this.Value;
          if (V.HasValue && this.TryGetEnumSet(out EnumSet _set))
            ((ObjectElement)this.ValueContainer[this.Indexer]).Attributes["set"] = _set.AsString();
        }
      }
    }
    public NullableEnumerationPropertyHandler
      (
        PropertyHandler parentHandler,
        IProperty property,
        Int32 indexer,
        IValueContainer objectValue,
        State state
      )
      : base(parentHandler, property, indexer, objectValue, _ => null, state)
    {
      {
        var handler = parentHandler;
        var chain = new PropertyHandlerChain(this);
        var prev = chain;
        while (handler is not null)
        {
          prev = prev.ChainParent(handler);
          handler = handler.ParentHandler;
        }
        this.EnumSetCallback = state.EnumSetFuncCallback(chain);
        if (this.EnumSetRequiresUpdate
          && this.ValueContainer.Contains(this.Indexer)
          && TryGetEnumSet(out EnumSet _set))
          ((ObjectElement)this.ValueContainer[this.Indexer]).Attributes["set"] = _set.AsString();
      }
    }
    #endregion
    /// <summary>
    /// After the base builds the element, the "set" attribute is added or overwritten. It is left
    /// unchanged when the set cannot be resolved.
    /// </summary>
    public override ObjectElement GetElement(IValueParent optionalParentElement = null)
    {
      var _el = base.GetElement(optionalParentElement);
      if (this.TryGetEnumSet(out EnumSet _enumSet))
        _el.Attributes["set"] = _enumSet.AsString();
      return _el;
    }

    #region Methods

    protected override Elements.Enum CreateElement
      (
        IValueParent parentContainer,
        Nullable<Enum> value
      )
    {
      // The new element is attached under the parent's object element when a parent is given. It
      // is filled from the value's state, and then the parent's Value is pointed at it.
      var newEl = new Elements.Enum(parentContainer?.AsObjectElement(), this.State);
      this.ValueToElementState(value).Restore(newEl);
      if (parentContainer != null)
        parentContainer.Value = newEl;
      return newEl;
    }

    protected override Nullable<Enum> ElementToValue(ObjectElementWithContent content)
    {
      // A null element gives null; otherwise content such as "3" becomes Enum member 3.
      return content.Null ? null : new Enum(content.Content.ToUInt16());
    }

    protected override ElementState ValueToElementState(Enum? value)
    {
      // The member is written with the invariant culture, so member 12 is stored as "12". A null
      // value gives null content.
      var state = new ElementState(value?.Member.ToString(CultureInfo.InvariantCulture));

      // The else binds to the inner if. A non-null value without a resolvable set flags a later
      // update, while a null value does neither.
      if (value.HasValue)
        if (this.TryGetEnumSet(out EnumSet _eSet))
          state.Attributes["set"] = _eSet.AsString();
        else
          this.EnumSetRequiresUpdate = true;
      return state;
    }

    protected override List<Failure> ValidateDataType()
    {
      var l = new List<Failure>();

      // Null values produce no failures.
      if (!Value.HasValue) return l;

      var prop = Property;
      var parentObject = GetParentObject();
      var eSetSize = EnumSize;

      if (this.TryGetEnumSet(out EnumSet _eSet))
      {
        // A set that resolves but has no translation is an error, unless it equals UInt16.MaxValue
        // (65535), which is exempt.
        if (!this.State.Translation.Contains((Int32)_eSet) && (Int32)_eSet != UInt16.MaxValue)
        {
          var f = new Failure("failure.enum.set.does.not.exist", Severity.Error, this.State.Strings, this, _eSet);
          l.Add(f);
        }
        else
          if (prop is not null
            && prop.Parent.Attributes.TryGetValue("category", out String category)
            && category == AttributeCategorySet.NumberOfStates.AsString())
        {
          // dynamic defers the comparison with the translation set's Size until run time, whatever
          // type the object property value has.
          dynamic objectProperty = parentObject.Properties[AttributeSet.ObjectProperty].Value;
          if (objectProperty != null)
            if (this.State.Translation.Contains((Int32)_eSet) && objectProperty > this.State.Translation.GetSet((Int32)_eSet).Size)
            {
              Failure f = new Failure("failure.enum.set.size.less.than.state.size", Severity.Error, this.State.Strings, this, this.State.Translation.GetSet((Int32)_eSet).Size, objectProperty);
              l.Add(f);
            }
        }
      }
      return l;
    }
    #endregion

    #region Overrides
    public override PropertyHandlerTypes HandlerType => PropertyHandlerTypes.Nullable | PropertyHandlerTypes.Custom | PropertyHandlerTypes.Date;
    #endregion
    #region Other Properties
    public Boolean HasEnumSet => this.TryGetEnumSet(out _);
    /// <summary>
    /// Gives the <see cref="EnumSet"/> if it can be determined, instead of throwing.
    /// </summary>
    public bool TryGetEnumSet(out EnumSet set) => EnumerationPropertyHandler.TryGetEnumSet(() => EnumSet, out set);

    /// <summary>
    /// Throws when no step yields a set; callers that must not throw use TryGetEnumSet.
    /// </summary>
    public EnumSet EnumSet
    {
      get
      {
        var prop = this.Property;

        if (prop is null)
          if (this.EnumSetCallback is not null)
          {
            var result = this.EnumSetCallback(this);
            // A callback result of 5 becomes EnumSet 5 through ushort. A null result falls through
            // to the throw below.
            if (result.HasValue) return (EnumSet)(ushort)result.Value;
          }

        if (prop is null) throw new Exception("Unable to determine the set.  There is no enumProp.");

        if (!prop.SetPropertyId.HasValue)
        {
          if (prop.Set.HasValue)
            return prop.Set.Value;
          else
            throw new Exception("Unable to determine the set.  The enumProp has no setPropId and no set.");
        }

        // Climbs Parent links from the value container to the nearest Object element, where
        // sibling properties live.
        var element = (ObjectElement)this.ValueContainer;
        while (element is not null and not Elements.Object) element = element.Parent;
        if (element is null) throw new Exception("Unable to find a parent Object element.");
        var objElement = element as Elements.Object;
        if (!objElement.Contains(prop.SetPropertyId.Value))
        {
          // The set property is absent on the object, so the code climbs the class definition to
          // its ObjectClass and looks the property up by id. Only an Enum default value is used.
          var propClass = prop as Classes.Elements.ClassDataElement;
          while (propClass is not null and not Classes.Elements.ObjectClass) propClass = propClass.Parent;

          var setProperty = (propClass as Classes.Elements.ObjectClass).GetProperties().Where(p => p.Id.HasValue && p.Id == prop.SetPropertyId).FirstOrDefault();

          if (setProperty is not null && setProperty.DefaultValue is Classes.Elements.Enum defaultEnum)
            return (EnumSet)(ushort)defaultEnum.Content.ToInt32();
          if (prop.Set.HasValue)
            return prop.Set.Value;
          else
            throw new Exception("Unable to determine the set.  The enumProp has no set.");
        }

        // The sibling's content is parsed as Int32 and then narrowed to ushort.
        return (EnumSet)(ushort)(objElement[prop.SetPropertyId.Value] as SolreTra.Tools.Garvevex.Objects.Elements.Enum).Content.ToInt32();
      }
    }
    /// <summary>
    /// Follows the same lookup as EnumSet, using SizePropertyId and UnsignedShort defaults. It
    /// returns null instead of throwing when neither a sibling, a default nor a fixed Size exists.
    /// </summary>
    public Int32? EnumSize
    {
      get
      {
        var prop = this.Property;

        if (prop is null) return null;
        if (!prop.SizePropertyId.HasValue) return prop.Size.HasValue ? prop.Size.Value : null;

        var element = (ObjectElement)this.ValueContainer;
        while (element is not null and not Elements.Object) element = element.Parent;
        if (element is null) throw new Exception("Unable to find a parent Object element.");
        var objElement = element as Elements.Object;
        if (!objElement.Contains(prop.SizePropertyId.Value))
        {
          var propClass = prop as Classes.Elements.ClassDataElement;
          while (propClass is not null and not Classes.Elements.ObjectClass) propClass = propClass.Parent;

          var sizeProperty = (propClass as Classes.Elements.ObjectClass).GetProperties().Where(p => p.Id.HasValue && p.Id == prop.SizePropertyId).FirstOrDefault();

          if (sizeProperty is not null && sizeProperty.DefaultValue is Classes.Elements.UnsignedShort defaultSize)
            return defaultSize.Content.ToInt32();
          else if (prop.Size.HasValue)
            return prop.Size.Value;
          else
            return null;
        }

        var elem = objElement[prop.SizePropertyId.Value] as Elements.UnsignedShort;
        return elem.Content.ToInt32();
      }
    }
    /// <summary>
    /// With translation set 4 holding member 9, the result is that member's name. Otherwise the
    /// "missing" template is formatted with 4 and 9. Resolving EnumSet here can throw.
    /// </summary>
    public String Text
    {
      get
      {
        if (!this.Value.HasValue) return null;
        var setID = (Int32)this.EnumSet;
        var member = this.Value.Value.Member;

        if (this.State.Translation is not null
          && this.State.Translation.Contains(setID))
        {
          var set = this.State.Translation.GetSet(setID);
          if (set.Contains(member)) return set.Get(member);
        }
        return String.Format(CultureInfo.InvariantCulture,
          this.State.Strings.Get("missing"),
          setID,
          member
        );
      }
    }
    #endregion
  }
}
