/*
 * Buffers objects for writing while turning each element that has a parent into a switch value on
 * that parent. The element itself is kept aside under a "parentRef:attrId" key for later lookup
 * through GetElement. Objects that are not elements are merged in unchanged.
 */
using System.Collections;

using SolreTra.GarvevexIII.Constants;
using SolreTra.Garvevex.DataAccess.DataTypes;

namespace SolreTra.Garvevex.DataAccess.LocalRequests
{
    /// <summary>
    /// Constructs a special adjusted version of the BufferedResultingObjects class
    /// used just for converting object-based write requests to element-based ones.
    /// All normalized objects will be pulled out as separate elements 
    /// not included in the objects list.
    /// </summary>
    public class NormalizedObjectBuffer : ObjectInstanceBuffer
    {
        private readonly Hashtable elements = new Hashtable();

        /// <summary>
        /// Rebuilds the key Write stores under, for example "R1:42" for parent R1 and attribute 42;
        /// it returns null when nothing was stored under that key.
        /// </summary>
        public ObjectInstance GetElement(string parentReference, ClassAttr attrId)
        {
            ushort id = (ushort)attrId;
            return (ObjectInstance)elements[parentReference + ":" + id.ToString()];
        }


        public override void Write(ObjectInstance obj)
        {
            #region If an element is normalized then switch it with a SWITCH object.

            ClassAttr attrId;
            if (obj.IsElement)
            {
                // Elements with no parent reference are neither merged nor stored, so they are
                // dropped.
                if (obj.ParentRef != null)
                {
                    attrId = (ClassAttr)obj.AttrIdAttr;

                    AttributeInstance[] props = obj.Attributes;
                    object switchVal = null;

                    // Takes the first switch property; if none exists, the switch value stays null
                    // and is still written.
                    foreach (AttributeInstance prop in props)
                    {
                        if ((ushort)prop.Id == (ushort)JalberioPropId.PROP_ID_SWITCH)
                        {
                            switchVal = prop.Value;
                            break;
                        }
                    }

                    AttributeInstance switchProp = new AttributeInstance(attrId, switchVal);
                    // The new object holds only this one attribute on the parent, and MergeIn
                    // combines it with whatever is already buffered for that parent.
                    ObjectInstance switchObj = new ObjectInstance(obj.ParentRef, obj.ParentClassId, "", "", 0, new AttributeInstance[] { switchProp });
                    MergeIn(switchObj);
                    // A later element with the same parent and attribute replaces the earlier one.
                    elements[obj.ParentRef + ":" + obj.AttrIdAttr.ToString()] = obj;
                }
            }
            else
            {
                MergeIn(obj);
            }

            #endregion
        }
    }
}
