using SolreTra.Tools.Garvevex.Objects.PropertyHandlers;

using System;

namespace SolreTra.Tools.Garvevex.Objects
{
    /// <summary>
    /// A chain of property handlers managed internally by PropertyHandler.Process for progressively looking behind at processed properties to check on their state path.
    /// </summary>
    public class PropertyHandlerChain
    {
        /// <summary>
        /// Parent. Disabled in external client code. Use Is and other available accessors for looking behind.
        /// </summary>
        private PropertyHandlerChain Parent { get; set; }

        /// <summary>
        /// Property handler. Disabled in external client code. Use Is and other available accessors for looking behind.
        /// </summary>
        private PropertyHandler PropertyHandler { get; set; }

        /// <summary>
        /// A single terminated chain.
        /// </summary>
        private static readonly PropertyHandlerChain End = new PropertyHandlerChain();

        /// <summary>
        /// Empty chain.
        /// </summary>
        public PropertyHandlerChain()
        {
        }

        /// <summary>
        /// Construct chain root with handler.
        /// </summary>
        /// <param name="propertyHandler">Backing property handler.</param>
        public PropertyHandlerChain(PropertyHandler propertyHandler)
        {
            // A chain built this way starts with no parent; ChainParent can link one later, but
            // only once.
            PropertyHandler = propertyHandler;
        }

        /// <summary>
        /// Chain parent.
        /// </summary>
        /// <param name="parent">Parent property handler.</param>
        /// <returns>New child link.</returns>
        public PropertyHandlerChain ChainParent(PropertyHandler parent)
        {
            // Each link can get a parent only once, which keeps the look-behind path a single
            // linear line.
            if (Parent != null)
            {
                throw new InvalidOperationException("This chain already has a parent.");
            }
            var child = new PropertyHandlerChain(parent);
            // The new link is stored as this link's parent and returned, so repeated calls walk
            // outward from the current handler one ancestor at a time.
            Parent = child;
            return child;
        }

        /// <summary>
        /// Look behind at the current handler.
        /// </summary>
        /// <param name="indexer">The comparison indexer.</param>
        /// <returns>Itself if criteria was met.</returns>
        public PropertyHandlerChain Is(int indexer)
        {
            // A link with no handler, whether an empty chain or End, never matches anything, so a
            // failed test returns End and later calls in a fluent sequence keep returning End.
            if (PropertyHandler == null)
            {
                // End is a single shared instance with no handler and no parent, so once any test
                // fails, every later Is or ParentIs call on it also fails.
                return End;
            }
            if (PropertyHandler.Indexer == indexer)
            {
                return this;
            }
            return End;
        }

        /// <summary>
        /// Look behind at the current handler.
        /// </summary>
        /// <param name="type">The comparison type.</param>
        /// <returns>Itself if criteria was met.</returns>
        public PropertyHandlerChain Is(PropertyHandlerTypes type)
        {
            if (PropertyHandler == null)
            {
                return End;
            }
            if (PropertyHandler.HandlerType == type)
            {
                return this;
            }
            return End;
        }

        /// <summary>
        /// Look behind at the current handler.
        /// </summary>
        /// <param name="indexer">The comparison indexer.</param>
        /// <param name="type">The comparison type.</param>
        /// <returns>Itself if criteria was met.</returns>
        public PropertyHandlerChain Is(int indexer, PropertyHandlerTypes type)
        {
            if (PropertyHandler == null)
            {
                return End;
            }
            if (PropertyHandler.Indexer == indexer && PropertyHandler.HandlerType == type)
            {
                return this;
            }
            return End;
        }

        /// <summary>
        /// Look behind at the parent handler.
        /// </summary>
        /// <param name="indexer">The comparison indexer.</param>
        /// <returns>The parent link if criteria was met.</returns>
        public PropertyHandlerChain ParentIs(int indexer)
        {
            // A missing parent, or a parent with no handler, counts as no match rather than
            // throwing.
            if (Parent == null || Parent.PropertyHandler == null)
            {
                return End;
            }
            if (Parent.PropertyHandler.Indexer == indexer)
            {
                // On a match the parent link is returned, so tests can be chained to climb further
                // up the path.
                return Parent;
            }
            return End;
        }

        /// <summary>
        /// Look behind at the parent handler.
        /// </summary>
        /// <param name="type">The comparison type.</param>
        /// <returns>The parent link if criteria was met.</returns>
        public PropertyHandlerChain ParentIs(PropertyHandlerTypes type)
        {
            if (Parent == null || Parent.PropertyHandler == null)
            {
                return End;
            }
            if (Parent.PropertyHandler.HandlerType == type)
            {
                return Parent;
            }
            return End;
        }

        /// <summary>
        /// Look behind at the parent handler.
        /// </summary>
        /// <param name="indexer">The comparison indexer.</param>
        /// <param name="type">The comparison type.</param>
        /// <returns>The parent link if criteria was met.</returns>
        public PropertyHandlerChain ParentIs(int indexer, PropertyHandlerTypes type)
        {
            if (Parent == null || Parent.PropertyHandler == null)
            {
                return End;
            }
            if (Parent.PropertyHandler.Indexer == indexer && Parent.PropertyHandler.HandlerType == type)
            {
                return Parent;
            }
            return End;
        }

        /// <summary>
        /// Check if chain is valid.
        /// </summary>
        /// <returns>True if there are more links to the chain.</returns>
        public bool IsTrue() => PropertyHandler != null;
    }
}
