/*
 * Implements the object element, whose children are property elements each keyed by an integer id
 * attribute. PropertyMap looks a property up by id while Items keeps the child order written out.
 * Values reach a property through a property-to-data-to-value chain, so the indexer walks from a
 * value up two Parent links to find the property it belongs to.
 */
using SolreTra.Tools.Garvevex.Objects.Global;
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Useful.DataStructures;
using SolreTra.Tools.Useful.Exceptions;
using SolreTra.Tools.Useful.Extensions;
using System;
using System.Collections.Generic;
using System.Linq;

namespace SolreTra.Tools.Garvevex.Objects.Elements
{
   [ElementName("object")]
   public class Object : ObjectElementWithMultipleChildren<Property>, IValueContainer
   {
      /// <summary>
      /// Maps id to property; it must stay in step with Items, which each mutating member updates
      /// alongside it.
      /// </summary>
      private Dictionary<int, Property> PropertyMap { get; set; }

      public Object(ObjectElement parent, State state) : base(parent, state)
      {
         this.PropertyMap = new Dictionary<int, Property>();
      }

      public Object(ObjectElement parent, DomNode node, State state) : base(parent, node, state)
      {
         this.PropertyMap = new Dictionary<int, Property>();

         DomName idAttributeName = DomNamespace.None.GetName("id");
         // Each property's id text is parsed as an integer; when two share an id, the later one
         // wins in the map while both stay in Items.
         this.Items.ForEach(item => this.PropertyMap[item.Attributes[idAttributeName].ToInt32()] = item);
      }
      
      public Property GetProperty(int propertyId)
      {
         Property retrieved;
         this.PropertyMap.TryGetValue(propertyId, out retrieved);
         // Returns null when no property has this id.
         return retrieved;
      }

      public Property GetProperty(AttributeSet propertyId) => this.GetProperty((int)propertyId);

      public bool Contains(int propertyId) => this.PropertyMap.ContainsKey(propertyId);

      public bool Contains(AttributeSet attributeSet) => this.Contains((int)attributeSet);

      public int Count => this.PropertyMap.Count;

      public IValue this[AttributeSet attributeSet]
      {
         get => this[(int)attributeSet];
         set => this[(int)attributeSet] = value;
      }

      public IValue this[int indexer]
      {
         // A missing id throws from the dictionary indexer, unlike GetProperty, which returns
         // null.
         get => this.PropertyMap [indexer].Data.Value;
         set
         {
            // The value's Parent must be a data element whose Parent is a Property, as
            // CreateValueParent builds them; the property's id is overwritten with the target
            // index.
            Property parentProperty = (Property)((ObjectElement)value).Parent.Parent;
            DomName idAttributeName = DomNamespace.None.GetName("id");
            parentProperty.Attributes[idAttributeName] = indexer.AsString();

            if (this.PropertyMap.ContainsKey(indexer))
            {
               // Replacing an existing id removes the first item with that id and appends the new
               // property, so the replaced entry moves to the end of the child order.
               this.PropertyMap[indexer] = parentProperty;

               for (int i = 0; i < this.Items.Count; i++)
               {
                  if (this.Items[i].Attributes[idAttributeName].ToInt32() == indexer)
                  {
                     this.Items.RemoveAt(i);
                     this.Items.Add(parentProperty);
                     break;
                  }
              }   
            }
            else
            {
               // Only new ids require the property to be a child of this object; the replace
               // branch above does not check.
               if (parentProperty.Parent != this)
               {
                  throw new ArgumentValueException<IValue>("value", value, "This object is not the parent of the given IValue's Parent property.");
               }

               this.PropertyMap[indexer] = parentProperty;
               this.Items.Add(parentProperty);
            }
         }
      }

      public void Delete(int propertyId)
      {
         // Ids are matched as invariant text, so id 7 matches an attribute of "7" but not "07";
         // only the first matching item is removed.
         string propertyIdAsString = propertyId.ToString(System.Globalization.CultureInfo.InvariantCulture);

         this.PropertyMap.Remove(propertyId);
         DomName idAttributeName = DomNamespace.None.GetName("id");

         for (int i = 0; i < this.Items.Count; i++)
         {
            if (this.Items[i].Attributes[idAttributeName] == propertyIdAsString)
            {
               this.Items.RemoveAt(i);
               break;
            }
         }
      }

      public void Insert(int indexer, IValue value)
      {
         this[indexer] = value;
      }

      public bool PruneOnDefault => true;

      /// <summary>
      /// The index is ignored: a new property holding new data is returned as the data, and nothing
      /// is added until a value is assigned through the indexer, which then sets the id.
      /// </summary>
      public IValueParent CreateValueParent(int indexer)
      {
         Property property = new Property(this, this.State);
         Data data = new Data(property, this.State);
         property.Data = data;

         return data;
      }

      public ElementState GetChildContent(int indexer) => new ElementState((ObjectElement)this[indexer]);

      public void SetChildContent(int indexer, ElementState content) => content.Restore((ObjectElement)this[indexer]);

      public IEnumerable<int> GetIndexers()
      {
         // Returns the map's live key collection, so changing this object while enumerating it
         // throws.
         return this.PropertyMap.Keys;
      }
   }
}
