using System.Collections.Generic;
using System.Linq;
using SolreTra.Garvevex.DataAccess.DataTypes;

namespace SolreTra.Garvevex.DataAccess.LocalRequests
{
    /// <summary>
    /// Gathers objects to write: objects of one reference are merged into one, later attribute
    /// values replacing earlier ones.
    /// </summary>
    public abstract class ObjectInstanceBuffer
    {
        private readonly Dictionary<string, ObjectInstance> objects = new Dictionary<string, ObjectInstance>();
        private readonly List<string> order = new List<string>();

        public abstract void Write(ObjectInstance obj);

        /// <summary>The merged objects, in the order their references first came.</summary>
        public ObjectInstance[] Objects
        {
            get { return order.Select(r => objects[r]).ToArray(); }
        }

        protected void MergeIn(ObjectInstance obj)
        {
            ObjectInstance existing;
            string key = obj.ReferenceString ?? string.Empty;
            if (!objects.TryGetValue(key, out existing))
            {
                objects[key] = obj;
                order.Add(key);
                return;
            }
            var attributes = (existing.Attributes ?? new AttributeInstance[0]).ToList();
            foreach (AttributeInstance attribute in obj.Attributes ?? new AttributeInstance[0])
            {
                attributes.RemoveAll(a => a.Id == attribute.Id);
                attributes.Add(attribute);
            }
            existing.Attributes = attributes.ToArray();
        }
    }
}
