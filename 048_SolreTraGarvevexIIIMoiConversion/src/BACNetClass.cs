/*
 * Builds a class description from an XML class element: it reads the id, the optional superclass
 * id and a major.minor version, then turns each child of the element's first child into a
 * BACNetProp, keeping the list sorted by attribute id.
 */
namespace SolreTra.GarvevexIII.MoiConversions
{
    using System;
    using System.Collections.Generic;
    using System.Xml;

    // describes the structure of the object in BACNet terms
    internal class BACNetClass
    {
        internal List<BACNetProp> Properties { get; private set; }
        internal int              ClassId      { get; set; }
        internal int              SuperClassId { get; private set; }
        internal int              MajorVersion { get; private set; }
        internal int              MinorVersion { get; private set; }

        public BACNetClass(XmlNode classNode)
        {
            ClassId = Convert.ToInt32(classNode.Attributes["id"].Value);
            // A missing superClassid attribute yields -1.
            SuperClassId = Convert.ToInt32(classNode.Attributes["superClassid"] == null ? "-1" : classNode.Attributes["superClassid"].Value);
            // classVersion must have at least two dot-separated parts; for example "2.1" gives
            // major 2 and minor 1.
            string[] versionParts = classNode.Attributes["classVersion"].Value.Split('.');
            MajorVersion = Convert.ToInt32(versionParts[0]);
            MinorVersion = Convert.ToInt32(versionParts[1]);

            // add attributes, ordered by id
            Properties = new List<BACNetProp>();
            // Largest id appended so far, so ids that arrive in ascending order take the plain
            // append path.
            int lastAttrAdded = -1;
            foreach (XmlNode propNode in classNode.FirstChild.ChildNodes)
            {
                int attr = Convert.ToInt32(propNode.Attributes["id"].Value);

                if (attr > lastAttrAdded)
                {
                    Properties.Add(new BACNetProp(propNode));
                    lastAttrAdded = attr;
                }
                else
                {
                    // For an out-of-order id, insert before the first property with a larger
                    // AttrId; ids 1, 5, 3 end up as 1, 3, 5.
                    int index = 0;
                    foreach (BACNetProp prop in Properties)
                    {
                        if (prop.AttrId > attr)
                        {
                            Properties.Insert(index, new BACNetProp(propNode));
                            break;
                        }
                        index++;
                    }
                }
            }
        }
    }
}
