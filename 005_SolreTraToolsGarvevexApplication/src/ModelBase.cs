/*
 * Base for models built over a Feature, with helpers that wrap the read of a named child DOM node
 * in a LazyCache, so that parsing waits until first access. Each helper takes the first child
 * whose name matches. The nullable variants return null when that child is missing or flagged nil,
 * while the int and bool variants fall back to 0 or false. NodeToEnum turns a node with a numeric
 * set attribute and numeric text into an EnumWithSet.
 */
namespace SolreTra.Tools.Garvevex.Applications.Controllers {
   using System.Linq;

   using SolreTra.Tools.Packaging;
   using SolreTra.Tools.Useful.DataStructures;
   using SolreTra.Tools.Useful.Extensions;
   using SolreTra.Tools.Garvevex.Constants;
   using SolreTra.Tools.Garvevex.Objects;
   using SolreTra.Tools.Translations;
   using SolreTra.Tools.Garvevex.Useful.Xml;

   /// <summary>
   /// Provides a basic Model definition for a dynamically managed object.
   /// </summary>
   public abstract class ModelBase {
      public Feature Feature { get; }

      public ModelBase(Feature feature) {
         Feature = feature;
      }

      /// <summary>
      /// Returns null rather than throwing when anything is absent: no node, no set attribute, or
      /// either value not parsing as a ushort (0 to 65535). For example, set="3" with text "70000"
      /// gives null, because 70000 overflows ushort.
      /// </summary>
      protected EnumWithSet NodeToEnum(DomNode node) {
         if (node == null) { return null; }
         if (!node.Attributes.TryGetValue("set", out var setValue)) { return null; }
         if (!ushort.TryParse(setValue, out var set)) { return null; }
         if (!ushort.TryParse(node.Content.Text, out var value)) {
            return null;
         }
         return new EnumWithSet((EnumSet)set, new Enum(value));
      }

      /// <summary>
      /// The lambda captures parent, so the child is searched only on the first Value read. A
      /// missing child gives 0, which looks the same as a stored 0.
      /// </summary>
      protected LazyCache<int> CreateLazyCachedInt(DomNode parent, string nodeName) => new LazyCache<int>(() => {
         DomNode node = parent.Content.Where(n => n.Name == nodeName).FirstOrDefault();
         if (node == null) { return 0; }
         return node.Content.Text.ToInt32(ParseFailureHandlingOptions.ReturnDefault);
      });
      protected LazyCache<int?> CreateLazyCachedNullableInt(DomNode parent, string nodeName) => new LazyCache<int?>(() => {
         DomNode node = parent.Content.Where(n => n.Name == nodeName).FirstOrDefault();
         if (node == null) { return null; }
         // The nil attribute counts only when its text parses as true, so nil="false" falls
         // through to parsing the content.
         if (node.Attributes.TryGetValue(DomConstants.Nil, out var isNilText) && isNilText.ToBoolean(false)) { return null; }
         return node.Content.Text.ToInt32(ParseFailureHandlingOptions.ReturnDefault);
      });
      protected LazyCache<long?> CreateLazyCachedNullableLong(DomNode parent, string nodeName) => new LazyCache<long?>(() => {
         DomNode node = parent.Content.Where(n => n.Name == nodeName).FirstOrDefault();
         if (node == null) { return null; }
         if (node.Attributes.TryGetValue(DomConstants.Nil, out var isNilText) && isNilText.ToBoolean(false)) { return null; }
         return node.Content.Text.ToInt64(ParseFailureHandlingOptions.ReturnDefault);
      });
      protected LazyCache<bool> CreateLazyCachedBool(DomNode parent, string nodeName) => new LazyCache<bool>(() => {
         DomNode node = parent.Content.Where(n => n.Name == nodeName).FirstOrDefault();
         if (node == null) { return false; }
         return node.Content.Text.ToBoolean(false);
      });
      /// <summary>
      /// NodeToEnum already handles a missing child, so the cached value may be null.
      /// </summary>
      protected LazyCache<EnumWithSet> CreateLazyCachedEnumWithSet(DomNode parent, string nodeName) => new LazyCache<EnumWithSet>(() => {
         return NodeToEnum(parent.Content.Where(n => n.Name == nodeName).FirstOrDefault());
      });
      /// <summary>
      /// The ?. makes a missing child give null rather than an empty string.
      /// </summary>
      protected LazyCache<string> CreateLazyCachedString(DomNode parent, string nodeName) => new LazyCache<string>(() => {
         return parent.Content.Where(n => n.Name == nodeName).FirstOrDefault()?.Content.Text;
      });
      /// <summary>
      /// Unlike CreateLazyCachedBool, this keeps missing or nil (null) apart from false.
      /// </summary>
      protected LazyCache<bool?> CreateLazyCachedNullableBool(DomNode parent, string nodeName) => new LazyCache<bool?>(() => {
         DomNode node = parent.Content.Where(n => n.Name == nodeName).FirstOrDefault();
         if (node == null) { return null; }
         if (node.Attributes.TryGetValue(DomConstants.Nil, out var isNilText) && isNilText.ToBoolean(false)) { return null; }
         return node.Content.Text.ToBoolean(false);
      });
   }
}
