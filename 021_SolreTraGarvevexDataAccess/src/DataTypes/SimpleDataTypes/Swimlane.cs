/*
 * Base for a swimlane identified by a state number, holding its XML node and a typed item list;
 * subclasses decide how items are matched by index, written into the XML, removed and renumbered.
 * The list starts empty and is filled through AddItem, as the factory does after construction.
 */
using System.Xml;

namespace SolreTra.Garvevex.DataAccess.DataTypes.SimpleDataTypes
{
    public abstract class Swimlane<T> : XmlDataType<Swimlane<T>>
    {
        private readonly int state;
        private readonly System.Collections.Generic.List<T> items;

        public abstract void RemoveItem(int index);
        public abstract bool ContainsItem(int index);
        public abstract void CreateXmlItem(T item);
        public abstract void ChangeItem(int oldIndex, int newIndex);

        protected Swimlane(XmlNode node, int state) : base(node)
        {
            this.state = state;
            this.items = new System.Collections.Generic.List<T>();
        }

        public int State
        {
            get { return this.state; }
        }

        /// <summary>
        /// Returns the live list, so callers and subclasses change it in place.
        /// </summary>
        public System.Collections.Generic.List<T> Items
        {
            get { return this.items; }
        }

        public void AddItem(T item)
        {
            this.items.Add(item);
        }

        /// <summary>
        /// Swimlanes are equal by state alone. GetHashCode likewise uses the state alone, so
        /// equal lanes always hash the same.
        /// </summary>
        public override bool Equals(Swimlane<T> other)
        {
            return this.state == other.state;
        }

        public override int GetHashCode()
        {
            unchecked
            {
                var result = this.state;
                return result.GetHashCode();
            }
        }

        /// <summary>
        /// Gives only the state, for example "2", in place of the node's XML from the base class.
        /// </summary>
        public override string ToString()
        {
            int state = this.state;
            return state.ToString();
        }
    }
}
