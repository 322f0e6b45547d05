/*
 * Handles a struct property, whose value is a container of child values, each managed by a child
 * handler reached by index. With no default factory, every default element is null. Validation
 * gathers the failures of each child in index order. SetElement copies the children of an incoming
 * container into the matching child handlers, all inside one undo/redo transaction.
 */
using System.Collections.Generic;
using SolreTra.Tools.Garvevex.Classes.Elements;
using SolreTra.Tools.Garvevex.Objects.Elements;
using SolreTra.Tools.Garvevex.Objects.Global;
using SolreTra.Tools.Validations;

namespace SolreTra.Tools.Garvevex.Objects.PropertyHandlers
{
    public class StructPropertyHandler : GenericStructPropertyHandler
    {
        public StructPropertyHandler(PropertyHandler parentHandler, IProperty property, int indexer, IValueContainer objectValue, System.Func<int, Classes.Elements.IValue> defaultElementFunc, State state) : base(parentHandler, property, indexer, objectValue, defaultElementFunc, state)
        {
        }

        /// <summary>
        /// Without a class-side default, the factory returns null for every index.
        /// </summary>
        public StructPropertyHandler(PropertyHandler parentHandler, IProperty property, int indexer, IValueContainer objectValue, State state) : base(parentHandler, property, indexer, objectValue, _ => null, state)
        {
        }

        public override PropertyHandlerTypes HandlerType => PropertyHandlerTypes.Struct;

        protected override List<Failure> ValidateDataType()
        {
            var failures = new List<Failure>();

            // Count() and the indexer come from the base class, and each child's failures are
            // appended in index order.
            for (var i = 0; i < Count(); i++)
            {
                failures.AddRange(this[i].Validate());
            }

            return failures;
        }

        public override void SetElement(Elements.IValue value)
        {
            // Grouping the per-child SetElement calls in one transaction lets a single undo revert
            // the whole struct.
            using (State.UndoRedo.StartTransaction("undoredo.struct.set.element"))
            {
                var structEl = value as IValueContainer;

                // Children are paired by position, so Items is expected to have at least
                // structEl.Count entries.
                for (var i = 0; i < structEl.Count; i++)
                {
                    Elements.IValue val = structEl[i];

                    this.Items[i].SetElement(val);
                }
            }
        }
    }
}
