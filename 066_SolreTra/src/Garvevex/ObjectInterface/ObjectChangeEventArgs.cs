/*
 * Event data for a created, deleted or updated object, carrying its reference, the affected
 * attribute ids and, for creates and updates, its class id. The factory methods pick the
 * constructor that fits each kind of change. The class id defaults to an empty string and is never
 * set to null.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using SolreTra.GarvevexIII.Constants;

namespace SolreTra.Garvevex.ObjectInterface
{
    public class ObjectChangeEventArgs : EventArgs
    {
        private readonly string reference;
        private readonly ReadOnlyCollection<ClassAttr> attributes;
        private readonly string classId = string.Empty;

        public string Reference
        {
            get { return reference; }
        }
        public IList<ClassAttr> AttributeIds
        {
            get { return attributes; }
        }
        public string ClassId
        {
            get { return classId; }
        }
        public ObjectChangeEventArgs(string reference, IList<ClassAttr> attributes)
        {
            // Both arguments are required; a delete with no attributes passes an empty array
            // rather than null.
            if (reference == null)
            {
                throw new ArgumentNullException("reference", "Invalid reference");
            }
            if (attributes == null)
            {
                throw new ArgumentNullException("attributes");
            }
            this.reference = reference;
            // ReadOnlyCollection wraps the caller's list instead of copying it, so later changes
            // to that list show through AttributeIds.
            this.attributes = new ReadOnlyCollection<ClassAttr>(attributes);
        }

        public ObjectChangeEventArgs(string reference)
            : this(reference, new ClassAttr[0])
        {
        }

        private ObjectChangeEventArgs(string reference, IList<ClassAttr> attributes, string classId)
            : this(reference, attributes)
        {
            // Null is turned into an empty string, which keeps ClassId non-null for handlers.
            this.classId = classId ?? string.Empty;
        }
        /// <summary>
        /// A create lists no attributes, only the new object's class id.
        /// </summary>
        public static ObjectChangeEventArgs ForCreate(string reference, string classId)
        {
            return new ObjectChangeEventArgs(reference, new ClassAttr[0], classId);
        }

        public static ObjectChangeEventArgs ForDelete(string reference)
        {
            return new ObjectChangeEventArgs(reference);
        }

        public static ObjectChangeEventArgs ForUpdate(string reference, IList<ClassAttr> attributes, string classId)
        {
            return new ObjectChangeEventArgs(reference, attributes, classId);
        }
    }
}
