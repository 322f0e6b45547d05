/*
 * Wraps a point object whose parent object is a hardware point, and resolves its device through
 * that parent. Model and AttributeName both rely on StructPropertyHandlerBySabdiId. It scans the
 * device's cafReservedPointList2 array for the struct whose pttArrayData entry holds this object's
 * BACoid. Model reads the cafSABDIobjectId string from that struct and splits it on '#'. It uses
 * the first piece to find a point template in the generic interface model, and the whole string to
 * pick the attribute. Equality and hashing both delegate to the wrapped Object, so two wrappers of
 * the same object compare equal.
 */
using System.Linq;
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Garvevex.Objects;
using SolreTra.Tools.Garvevex.Useful;
using SolreTra.Tools.Garvevex.Objects.Elements;
using SolreTra.Tools.Garvevex.Objects.PropertyHandlers;
using BACoid = SolreTra.Tools.Garvevex.Objects.BACoid;
using SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces.Elements;

namespace SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces
{
    public class ExtensionAttributePoint : Point
    {
        internal ExtensionAttributePoint(Object pointObject)
            : base(pointObject)
        { }

        public PropertyHandler DefaultValue
        {
            get
            {
                return Object.Properties[AttributeSet.relinquishDefault];
            }
        }

        public HardwarePoint HardwarePoint
        {
            // A new HardwarePoint is built from Object.Parent on each access, so Device below
            // always reflects the current parent.
            get { return new HardwarePoint(Object.Parent); }
        }

        public override Device Device
        {
            get
            {
                return HardwarePoint.Device;
            }
        }

        public override bool Equals(object obj)
        {
            if (obj == null)
            {
                return false;
            }

            ExtensionAttributePoint otherItem = obj as ExtensionAttributePoint;
            if (otherItem == null)
            {
                return false;
            }

            // Compares only the wrapped objects; this matches GetHashCode, so wrappers work as
            // dictionary keys.
            return Object.Equals(otherItem.Object);
        }

        public override int GetHashCode()
        {
            return Object.GetHashCode();
        }

        public override string ToString()
        {
            return "Extension Attribute Point: " + Name;
        }

        public PointAttributeModel Model
        {
            get
            {
                // Get the SABDI reference on the point and match it up to the point attribute

                try
                {
                    // Null here means the device is not a generic interface or no list entry
                    // carries this point's BACoid; Model then returns null.
                    var structProp = StructPropertyHandlerBySabdiId;

                    if (structProp == null) return null;

                    // try to use the reference
                    var sabdiId = structProp.Items[StructElementSet.cafSABDIobjectId].First().AsString().Value;
                    var genericInterface = ((ChildDevice)Device).GenericInterface;
                    if (genericInterface.InterfaceModel != null)
                    {
                        // Example: "T1#A2" finds the template with Id "T1", then the attribute
                        // whose Id is the full "T1#A2".
                        var idSplit = sabdiId.Split('#');
                        var pointId = idSplit[0];

                        var point = genericInterface.InterfaceModel.PointTemplates.FirstOrDefault(gpm => gpm.Id == pointId);

                        // Yields null when no template has that Id.
                        return point?.Attributes.FirstOrDefault(pam => pam.Id == sabdiId);
                    }

                    return null;
                }
                catch (System.Exception ex)
                {
                    throw new System.IO.InvalidDataException("Unexpected data in the CAF SABDI object", ex);
                }
            }
        }

        public string AttributeName
        {
            get
            {
                var sProp = StructPropertyHandlerBySabdiId;
                if (sProp == null) return null;

                // Unlike Model, this getter has no try/catch, so any failure here reaches the
                // caller unwrapped.
                return (string)sProp.Items[StructElementSet.cafPropertyId].FirstOrDefault().Value;
            }
        }

        private StructPropertyHandler StructPropertyHandlerBySabdiId
        {
            get
            {
                // It doesn't appear that the object really has a instance struct as you might expect
                // so we will have to go looking for the one with the matching bacoid

                // can't find instances without a generic interface
                if (!Device.Model.IsGenericInterface) return null;

                BACoid bacoidToMatch = Object.ObjectIdentifier;
                // Entries whose pttArrayData element is missing, or not a BACoid, never match;
                // when no entry matches, the trailing ?. returns null.
                return ((((GenericListPropertyHandler)Device.Object.Properties[AttributeSet.cafReservedPointList2].AsArray()).Items
                    .FirstOrDefault(se =>
                    {
                        var bCoid = se.AsStruct().Items[StructElementSet.pttArrayData].FirstOrDefault();
                        return bCoid != null && bCoid.AsBACoid()?.Value == bacoidToMatch;
                    }))
                    ?.AsStruct());
            }
        }
    }
}
