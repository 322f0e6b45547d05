/*
 * Exposes one I/O port node of a device as a read-only model. Each field is a LazyCache built in
 * the constructor, which reads its child nodes of the port node when first used, and the
 * properties convert the cached enum-with-set values into their specific set types. Two ports are
 * equal when their data type, type, number and parent device match. Name is not part of equality.
 */
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Packaging;
using SolreTra.Tools.Packaging.Bundles;
using SolreTra.Tools.Useful.DataStructures;
using SolreTra.Tools.Useful.Extensions;
using System.Collections.Generic;
using System.Linq;

namespace SolreTra.Tools.Garvevex.Applications.Controllers
{
    public class IOPortModel : ModelBase, IIOPortModel
    {
        #region -- FIELDS --
        /// <summary>
        /// The two-type form caches a list but hands out an IEnumerable view of it.
        /// </summary>
        private LazyCache<List<EnumWithSet>, IEnumerable<EnumWithSet>> signals;
        private LazyCache<EnumWithSet> dataType;
        private LazyCache<EnumWithSet> type;
        private LazyCache<int> number;
        private LazyCache<string> name;
        private LazyCache<string> deviceType;
        private LazyCache<List<string>, IEnumerable<string>> preferredModules;
        private LazyCache<AttributeSet?> attributeId;
        #endregion
        #region -- PROPERTIES --
        public IEnumerable<SignalSet> Signals
        {
            get
            {
                // MemberAs converts each cached entry on every enumeration. The cache keeps only
                // the raw enum-with-set values.
                return signals.Value.Select(e => e.MemberAs<SignalSet>());
            }
        }
        public PortDataTypeSet DataType
        {
            get
            {
                return dataType.Value.MemberAs<PortDataTypeSet>();
            }
        }
        public IOPortTypeSet Type
        {
            get
            {
                return type.Value.MemberAs<IOPortTypeSet>();
            }
        }
        /// <summary>
        /// The cached value is a plain int, so this nullable property never returns null as
        /// written.
        /// </summary>
        public int? Number
        {
            get
            {
                return number.Value;
            }
        }
        public string Name { get { return name.Value; } }
        public string DeviceType
        {
            get
            {
                return deviceType.Value;
            }
        }
        public IEnumerable<string> PreferredModules
        {
            get
            {
                return preferredModules.Value;
            }
        }
        public AttributeSet? Property
        {
            get
            {
                return attributeId.Value;
            }
        }
        public DeviceModel ParentModel { get; private set; }
        #endregion
        #region -- CONSTRUCTORS --
        internal IOPortModel(DeviceModel parentModel, DomNode ioPortNode, Feature feature)
            : base(feature)
        {
            ParentModel = parentModel;
            signals = new LazyCache<List<EnumWithSet>, IEnumerable<EnumWithSet>>(
                () =>
                {
                    // Every Signal child becomes one entry, in document order, and duplicates are
                    // kept.
                    return ioPortNode.Content.Where(n => n.Name == "Signal").Select(n => NodeToEnum(n)).ToList();
                },
                t =>
                {
                    // Select wraps the list in an iterator, so callers receive a sequence they
                    // cannot cast back to the cached List and change.
                    return t.Select(n => n);
                });
            dataType = CreateLazyCachedEnumWithSet(ioPortNode, "DataType");
            type = CreateLazyCachedEnumWithSet(ioPortNode, "Type");
            number = CreateLazyCachedInt(ioPortNode, "Number");
            name = CreateLazyCachedString(ioPortNode, "Name");
            deviceType = CreateLazyCachedString(ioPortNode, "DeviceType");
            preferredModules = new LazyCache<List<string>, IEnumerable<string>>(
                () =>
                {
                    // Each PreferredModules child adds its text as a separate entry.
                    return ioPortNode.Content.Where(n => n.Name == "PreferredModules").Select(n => n.Content.Text).ToList();
                },
                t =>
                {
                    return t.Select(k => k);
                });
            // Only the first AttributeId child is used. Without one the port has no property and
            // Property returns null.
            attributeId = new LazyCache<AttributeSet?>(() =>
            {
                var attributeId = ioPortNode.Content.Where(n => n.Name == "AttributeId").FirstOrDefault();
                if (attributeId == null)
                {
                    return null;
                }
                // Text that fails to parse falls back to 0 through
                // ParseFailureHandlingOptions.ReturnZero. The number goes through ushort before
                // becoming an AttributeSet, so "12" gives (AttributeSet)12.
                return (AttributeSet)(ushort)attributeId.Content.Text.ToInt32(ParseFailureHandlingOptions.ReturnZero);
            });
        }
        #endregion
        #region -- OVERRIDES --
        public override bool Equals(object obj)
        {
            if (obj == null)
            {
                return false;
            }
            IOPortModel a = obj as IOPortModel;
            // This uses the overloaded operator, which stops at its null checks and never calls
            // Equals, so the comparison does not recurse.
            if ((IOPortModel)null == a)
            {
                return false;
            }
            if (DataType == a.DataType && Type == a.Type && Number == a.Number && ParentModel == a.ParentModel)
            {
                return true;
            }
            return false;
        }
        /// <summary>
        /// The hash uses the same four fields as Equals, so ports that are equal also hash equally.
        /// The unchecked block lets the multiply-add chain wrap on overflow instead of throwing.
        /// </summary>
        public override int GetHashCode()
        {
            unchecked
            {
                int hash = 17;
                hash = hash * 486187739 + DataType.GetHashCode();
                hash = hash * 486187739 + Type.GetHashCode();
                hash = hash * 486187739 + Number.GetHashCode();
                hash = hash * 486187739 + ParentModel.GetHashCode();
                return hash;
            }
        }
        /// <summary>
        /// ReferenceEquals handles the same instance and the case where both are null. The casts to
        /// object avoid calling this operator again while testing for null.
        /// </summary>
        public static bool operator ==(IOPortModel a, IOPortModel b)
        {
            if (System.Object.ReferenceEquals(a, b))
            {
                return true;
            }
            if (((object)a == null) || ((object)b == null))
            {
                return false;
            }
            return a.Equals(b);
        }
        public static bool operator !=(IOPortModel a, IOPortModel b)
        {
            return !(a == b);
        }
        public override string ToString()
        {
            return Name;
        }
        #endregion
    }
}
