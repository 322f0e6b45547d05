/*
 * Builds dotted partial references for items visited parent before child, keeping a stack that
 * holds the current ancestor chain. Each processed item is pushed with its partial reference, and
 * each later item pops entries until its parent is on top.
 */
using System.Collections.Generic;
using SolreTra.Garvevex.BACnet;

namespace SolreTra.Garvevex.Navigation
{
   public class PartialReferenceGenerator
   {
      #region Public Members
      public PartialReferenceGenerator()
      {
         this.referenceStack = new Stack<StackEntry>();
      }

      public string ProcessItem(Item item)
      {
         string partialReference = string.Empty;
         if (referenceStack.Count != 0)
         {
            StackEntry top = referenceStack.Peek();
            // Unwinds to the item's parent; if no entry matches, the stack empties and Peek throws
            // InvalidOperationException.
            while (!item.ParentBACnetObjectIdentifier.Equals(top.BACoid))
            {
               referenceStack.Pop();
               top = referenceStack.Peek();
            }
            // The first item gets an empty reference. Example: root, then child A, then A's child
            // B, then root's child C yield "", "A", "A.B" and "C".
            partialReference = top.PartialReference.Length == 0 ?
                                                      item.Identifier.Reference :
                                                      top.PartialReference + "." + item.Identifier.Reference;
         }
         referenceStack.Push(new StackEntry(partialReference, item.BACnetObjectIdentifier));
         return partialReference;
      }

      public string PartialReference
      {
         get
         {
            // Reads the most recently processed item's reference, and throws if ProcessItem has
            // not been called yet.
            return referenceStack.Peek().PartialReference;
         }
      }
      #endregion

      #region private Members
      #region Nested Types

      private class StackEntry
      {
         #region Construction

         public StackEntry
            (
               string partialReference,
               ObjectIdentifier bacoid
            )
         {
            PartialReference = partialReference;
            BACoid = bacoid;
         }
         #endregion

         #region Public Members
         #region Properties

         public string PartialReference { get; private set; }
         public ObjectIdentifier BACoid { get; private set; }
         #endregion
         #endregion
      }
      #endregion

      private readonly Stack<StackEntry> referenceStack;
      #endregion
   }
}
