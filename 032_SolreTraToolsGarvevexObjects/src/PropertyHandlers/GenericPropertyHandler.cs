using SolreTra.Tools.Garvevex.Classes.Elements;
using SolreTra.Tools.Garvevex.Objects.Elements;
using SolreTra.Tools.Garvevex.Objects.Global;
using SolreTra.Tools.Garvevex.Objects.UndoRedo;
using SolreTra.Tools.Useful.Extensions.Exceptions;
using System;
using System.Linq;
using IValue = SolreTra.Tools.Garvevex.Objects.Elements.IValue;

namespace SolreTra.Tools.Garvevex.Objects.PropertyHandlers
{
   /// <summary>
   /// Defines the base class you can use to build a property handler
   /// </summary>
   /// <typeparam name="T">Type of the property you are handling</typeparam>
   /// <typeparam name="TObjectElementValue">Type of the element that represents the property</typeparam>
   /// <typeparam name="TPropertyElement">Type of the element in the class instance that represents the property</typeparam>
   public abstract class GenericPropertyHandler<T,TObjectElementValue,TPropertyElement>: PropertyHandlerWithClassData<TPropertyElement>
      where TObjectElementValue : ObjectElement, IValue
      where TPropertyElement : IProperty
   {
      /// <summary>
      /// Gets the default value for this property
      /// </summary>
      private Func<int, T> DefaultValueFunc{ get; }

      /// <summary>
      /// Gets the default value for this instance of a property. If default value is null, may return null.
      /// </summary>
      protected T Default => DefaultValueFunc( Indexer );

      /// <summary>
      /// You can get or set the value for this property directly 
      /// </summary>
      public T Value
      {
         get => Get();
         set => Set( value );
      }

      /// <summary>
      /// Gets if the property handler is pointing to a default value
      /// </summary>
      public override bool IsDefault
      {
         get
         {
            // An absent slot counts as default without reading it. Otherwise the stored value is
            // compared with object.Equals, which also accepts null values.
            if ( !ValueContainer.Contains( Indexer ) )
            {
               return true;
            }
            return object.Equals( Value, Default );
         }
      }

      /// <summary>
      /// Defines the base class you can use to build a property handler
      /// </summary>
      /// <param name="parentHandler">The parent property handler this property handler belongs to</param>
      /// <param name="property">A class element that can be valid. If this is a subhandler, this property is going to be ignored (you can pass null) and the parent property will be used</param>
      /// <param name="indexer">Object Array index</param>
      /// <param name="valueContainer">Container from where to get and set the object value</param>
      /// <param name="defaultValueFunc">Property Default Value Function.</param>
      /// <param name="state">State where to create the objects</param>
      protected GenericPropertyHandler( PropertyHandler parentHandler, IProperty property, int indexer, IValueContainer valueContainer, Func<int,T> defaultValueFunc, State state ) : base( parentHandler )
      {
         State = state;
         ValueContainer = valueContainer;
         Property = (TPropertyElement)property;
         DefaultValueFunc = defaultValueFunc.ThrowOnNullArgument( nameof( defaultValueFunc ) );
         Indexer = indexer;

         // A missing or null slot is initialised to the default inside IgnoreSection, so building
         // the handler leaves no undo step. When pruning is on, no element is created.
         if ( !valueContainer.Contains( Indexer ) || valueContainer[ Indexer ] == null )
         {
            //point to default element that may be created later
            state.UndoRedo.IgnoreSection( () => SetToDefault() );
         }
         else if ( valueContainer[ Indexer ] is IReferenceElement )
         {
            // For an existing reference element, the current value is passed as the previous value
            // so listeners can register the reference that is already held.
            NotifyReferenceChanged( Value );//new to old, but it's sameish in this case
         }
      }

      /// <summary>
      /// Implement in derived classes to return the actual value of the property
      /// </summary>
      /// <returns>The object</returns>
      protected override object GetValue()
      {
         return Get();
      }

      /// <summary>
      /// Implement in derived classes to set the actual value of the property to the object info collection
      /// </summary>
      protected override void SetValue( object value )
      {
         // Dynamic dispatch binds to Set(T) at run time, so a value that does not convert to T
         // fails with a binder exception instead of a compile error.
         Set( (dynamic)value );
      }

      /// <summary>
      /// Actual get
      /// </summary>
      /// <returns></returns>
      protected T Get()
      {
         if ( ValueContainer.Contains( Indexer ) && ValueContainer[ Indexer ] != null )
         {
            // This cast throws if the stored element is not an ObjectElementWithContent. The name
            // check that follows only rejects element kinds the factory does not register for
            // TObjectElementValue.
            var elementAsContent = (ObjectElementWithContent)ValueContainer[ Indexer ];
            if ( !State.ObjectFactory.GetElementNames<TObjectElementValue>().Contains( elementAsContent.ElementName ) )
            {
               throw new InvalidOperationException( "The current element content type, " + elementAsContent.ElementName + ", is not supported by this property handler. If trying to access a value via a numeric property handler, check the NumericHandlerType property." );
            }
            return ElementToValue( elementAsContent );
         }
         return Default;
      }

      /// <summary>
      /// Gets a default element for the current handler
      /// </summary>
      /// <param name="optionalParentElement">Optional parent, to use when establishing the parent-child relationship</param>
      /// <returns></returns>
      public override ObjectElement GetDefaultElement( IValueParent optionalParentElement = null )
      {
         // The element is built from the default value only. Nothing is stored in the container
         // and no undo step is recorded.
         return (ObjectElement)CreateElement( optionalParentElement, Default );

      }

      /// <summary>
      /// Actual set to default
      /// </summary>
      public override void ClearToDefault()
      {
         SetToDefault();
      }

      /// <summary>
      /// Implement when the implementation of set must be an actual ObjectElement
      /// </summary>
      /// <param name="value"></param>
      public override void SetElement( IValue value )
      {
         // A non-content element becomes null through the as cast, and how ElementToValue handles
         // null is up to the derived class.
         Value = ElementToValue( value as ObjectElementWithContent );
      }

      /// <summary>
      /// Gets and sets a value.
      /// </summary>
      /// <returns></returns>
      protected void Set( T value )
      {
         //if there is a default value, define what should be done
         var defValue = Default;
         // A null default means values are never pruned and the root property element is always
         // ensured. For a value type T this check is always true.
         var hasDefault = defValue != null;
         bool canPruneValue;
         bool ensureRootPropertyElementIsPresent = false;
         // When PruneOnDefault is set, a value equal to the default is removed from the container,
         // and any other value forces the root element. When it is off, nothing is pruned and only
         // non-default values force the root element. object.Equals also accepts a null value.
         if ( ValueContainer.PruneOnDefault )
         {
            if ( hasDefault && object.Equals( value, defValue ) )
            {
               canPruneValue = true;
            }
            else
            {
               canPruneValue = false;
               ensureRootPropertyElementIsPresent = true;
            }
         }
         else
         {
            canPruneValue = false;
            if ( !hasDefault || !object.Equals( value, defValue ) )
            {
               ensureRootPropertyElementIsPresent = true;
            }
         }

         //set the value
         SetKnowingIfValueCanBePruned( value, canPruneValue, ensureRootPropertyElementIsPresent );

      }

      /// <summary>
      /// Actual setting
      /// </summary>
      private void SetToDefault()
      {
         var value = Default;
         //if there is a default value, define what should be done
         var hasDefault = value != null;
         // Without a default there is nothing to fall back on, so the element is kept even when
         // the container prunes on default.
         bool canPruneValue = ValueContainer.PruneOnDefault; //if we're pruning and value is default, then prune!
         if ( !hasDefault )
         {
            canPruneValue = false;
         }
         //set the value
         SetKnowingIfValueCanBePruned( value, canPruneValue, false ); //no need to create the root property, since a default value won't be in the file...
      }

      /// <summary>
      /// Gets and sets a value.
      /// </summary>
      /// <param name="value">Value to set</param>
      /// <param name="canPruneValue">Defines if can eliminate a value</param>
      /// <param name="ensureRootPropertyElementIsPresent">Defines if the root element should be present even in top level properties</param>
      /// <returns></returns>
      private void SetKnowingIfValueCanBePruned( T value, bool canPruneValue, bool ensureRootPropertyElementIsPresent )
      {
         var alreadyExists = ValueContainer.Contains( Indexer ) && ValueContainer[ Indexer ] != null;
         // Only an element whose runtime type is exactly TObjectElementValue counts as the same
         // type. A subclass instance is replaced as a whole element rather than having its content
         // swapped.
         var alreadyExistsWithSameType = alreadyExists && ValueContainer[ Indexer ].GetType() == typeof( TObjectElementValue );

         // oldValue stays default(T) unless this handler is an IReferenceProperty. It is read
         // before any change so NotifyReferenceChanged receives the value as it was before this
         // set.
         T oldValue = default( T );
         if ( this is IReferenceProperty ) 
         {
            oldValue = Value;
         }
         // The four branches split on prune versus keep and on whether an element exists, and,
         // when one exists, whether its type matches. When pruning is allowed and nothing is
         // stored, no branch runs. When the content is equal, nothing is recorded, so repeated
         // sets of the same value add no undo steps.
         if ( !canPruneValue && !alreadyExists ) //cannot prune and does not exist yet...
         {
            using ( var tt = State.UndoRedo.StartTransaction( "undoredo.set.property.id.to", Indexer, value ) )
            {
               if ( ensureRootPropertyElementIsPresent )
               {
                  //ensure parent containers have the right type of content
                  EnsureRootElementIsPresent();
               }
               // The element is created inside redo, so each redo builds a fresh element under a
               // freshly created value parent. Undo deletes the slot, returning it to its state
               // before the set.
               State.UndoRedo.Do( new Undoable( State,
                                             redo: () => {
                                                //create instance
                                                var parent = ValueContainer.CreateValueParent( Indexer );
                                                var element = CreateElement( parent, value );
                                                //assign instance
                                                ValueContainer[ Indexer ] = element;
                                                //diff callback
                                                NotifyValueChanged();
                                             },
                                             undo: () => {
                                                ValueContainer.Delete( Indexer );
                                                NotifyValueChanged();
                                             },
                                             "undoredo.set.property.id.to", Indexer, value ) );
            }
         }
         else if ( !canPruneValue && alreadyExists && !alreadyExistsWithSameType ) //cannot prune but elements exist and the element is different
         {
            //element exists but is of a different type...
            using ( var tt = State.UndoRedo.StartTransaction( "undoredo.set.property.id.to", Indexer, value ) )
            {
               // The replaced element is captured before the transaction so undo can put back the
               // exact previous instance, including its different type.
               var previousElement = ValueContainer[ Indexer ];
               if ( ensureRootPropertyElementIsPresent )
               {
                  //ensure parent containers have the right type of content
                  EnsureRootElementIsPresent();
               }
               State.UndoRedo.Do( new Undoable( State,
                                             redo: () => {
                                                //create instance
                                                var parent = ValueContainer.CreateValueParent( Indexer );
                                                var element = CreateElement( parent, value );
                                                //assign instance
                                                ValueContainer[ Indexer ] = element;
                                                //diff callback
                                                NotifyValueChanged();
                                             },
                                             undo: () => {
                                                // Undo restores the old element object itself rather
                                                // than rebuilding it from a value.
                                                ValueContainer[ Indexer ] = previousElement;
                                                //diff callback
                                                NotifyValueChanged();
                                             },
                                             "undoredo.set.property.id.to", Indexer, value ) );
            }
         }
         else if ( !canPruneValue && alreadyExists && alreadyExistsWithSameType ) //cannot prune but elements exist
         {
            //element exists, but maybe is the same...
            var previousContent = ValueContainer.GetChildContent( Indexer );
            // The element state is compared to the current child content, so a value equal to what
            // is already stored records no undoable step.
            var newContent = ValueToElementState( value );
            if ( !newContent.Equals( previousContent ) ) //is different
            {
               using ( var tt = State.UndoRedo.StartTransaction( "undoredo.set.property.id.to", Indexer, value ) )
               {
                  if ( ensureRootPropertyElementIsPresent )
                  {
                     //ensure parent containers have the right type of content
                     EnsureRootElementIsPresent();
                  }
                  State.UndoRedo.Do( new Undoable( State,
                                                   redo: () => {
                                                      // ValueToElementState is evaluated again on each
                                                      // redo instead of reusing newContent, so every
                                                      // replay assigns its own state object.
                                                      ValueContainer.SetChildContent( Indexer, ValueToElementState( value ) );
                                                      //diff callback
                                                      NotifyValueChanged();
                                                   },
                                                   undo: () => {
                                                      ValueContainer.SetChildContent( Indexer, previousContent );
                                                      //diff callback
                                                      NotifyValueChanged();
                                                   },
                                                   "undoredo.set.property.id.to", Indexer, value ) );
               }
            }
         }
         else if ( canPruneValue && alreadyExists ) //can prune and element exists
         {
            //can be removed
            var previousElement = ValueContainer[ Indexer ];
            // Pruning runs without StartTransaction, so it is recorded as a single Do call. Undo
            // reinserts the captured element, bringing back the stored value.
            State.UndoRedo.Do( new Undoable( State,
                                          redo: () => {
                                             //delete the element
                                             ValueContainer.Delete( Indexer );
                                             //diff callback
                                             NotifyValueChanged();
                                          },
                                          undo: () => {
                                             ValueContainer[ Indexer ] = previousElement;
                                             //diff callback
                                             NotifyValueChanged();
                                          },
                                          "undoredo.set.property.id.to", Indexer, value ) );
         }

         // Runs after whichever branch was taken, including when nothing changed, so reference
         // handlers are notified on every set.
         if ( this is IReferenceProperty )
         {
            NotifyReferenceChanged( oldValue );
         }
      }

      /// <summary>
      /// Creates an ObjectElement to hold the value
      /// </summary>
      /// <param name="parentContainer"></param>
      /// <returns></returns>
      protected abstract TObjectElementValue CreateElement( IValueParent parentContainer, T value );

      /// <summary>
      /// Implement to return the ElementState of a T value
      /// </summary>
      /// <param name="value">Value of the property as defined for this property handler</param>
      /// <returns></returns>
      protected abstract ElementState ValueToElementState( T value );

      /// <summary>
      /// Implement to return the value of a TObjectElementValue element
      /// </summary>
      /// <param name="content">Actual element that holds the value</param>
      /// <returns></returns>
      protected abstract T ElementToValue( ObjectElementWithContent content );

      /// <summary>
      /// Implements the reference change event for a reference property
      /// </summary>
      /// <param name="previousValue"></param>
      protected virtual void NotifyReferenceChanged( T previousValue )
      {
         
      }
   }
}
