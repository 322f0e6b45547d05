using System.Linq;
using System.Xml;

namespace SolreTra.Garvevex.DataAccess.LocalRequests
{
    /// <summary>
    /// Util class to remove objects from a cct archive for the purposes of 
    /// switching release modes while modifing databases is still expensive.
    /// </summary>
    public static class CCTArchiveHardwareObjectHelper
    {
        /// <summary>
        /// Removes attribute values on objects in the cif not supported by
        /// 10.1.PI.
        /// </summary>
        /// <param name="cifXml">Cif</param>
        /// <param name="nsPrefix">ns prefix</param>
        /// <param name="nsMgr">Prefix</param>
        /// <returns>Number removed</returns>
        public static int RemoveControlPointAndSensorAttributeValues(XmlDocument cifXml, string nsPrefix,
            XmlNamespaceManager nsMgr)
        {
            // We won't remove the physical type, since early and late 10.0 use a different class for the control points.
            string cctQuery = string.Format("/{0}:objects/{0}:object[@classid = '555' or @classid = '556']/{0}:property[@id = '3672' or @id = '3398' or @id = '3399' or @id = '3579']", nsPrefix);
            // Only property elements are removed here, so the returned count, which counts object
            // elements only, is always 0.
            return RemoveSelectedNodes(cifXml, nsMgr, cctQuery);
        }

        /// <summary>
        /// Removes hardware objects in the cif not supported by 10.1.PI.
        /// </summary>
        /// <param name="cifXml">Cif</param>
        /// <param name="nsPrefix">ns prefix</param>
        /// <param name="nsMgr">Prefix</param>
        /// <returns>Number removed</returns>
        public static int RemoveHardwareObjects(XmlDocument cifXml, string nsPrefix, XmlNamespaceManager nsMgr)
        {
            // port, device, firestat, recalc, hddevice, indevice, stage, pidstage, pi, lead_lag, analog_control_point, binary_control_point, fan_status, sequencer
            // Physical and masstransport must be removed manually.
            string cctQuery = string.Format("/{0}:objects/{0}:object[@classid = '240' or @classid = '241' or @classid = '242' or @classid = '243' or @classid = '239' or @classid = '307' or @classid = '415' or @classid = '598' or @classid = '627' or @classid = '628' or @classid = '165' or @classid = '141' or @classid = '168' or @classid = '640' or @classid = '632' or @classid = '670' or @classid = '671' or @classid = '672' or @classid = '673' or @classid = '674' or @classid = '246' or @classid = '251' or @classid = '259']",
                nsPrefix);
            return RemoveSelectedNodes(cifXml, nsMgr, cctQuery);
        }

        /// <summary>
        /// Removes hardware objects in the cif not supported by 10.1.PI,
        /// apart from classes 307 and 415.
        /// </summary>
        /// <param name="cifXml">Cif</param>
        /// <param name="nsPrefix">ns prefix</param>
        /// <param name="nsMgr">Prefix</param>
        /// <returns>Number removed</returns>
        public static int RemoveNonMSTMasterHardwareObjects(XmlDocument cifXml, string nsPrefix,
            XmlNamespaceManager nsMgr)
        {
            // port, device, firestat, recalc, hddevice, indevice, stage, pidstage, pi, lead_lag, analog_control_point, binary_control_point, fan_status, sequencer
            string cctQuery = string.Format("/{0}:objects/{0}:object[@classid = '240' or @classid = '241' or @classid = '242' or @classid = '243' or @classid = '239' or @classid = '598' or @classid = '627' or @classid = '628' or @classid = '165' or @classid = '141' or @classid = '168' or @classid = '640' or @classid = '632' or @classid = '670' or @classid = '671' or @classid = '672' or @classid = '673' or @classid = '674' or @classid = '246' or @classid = '251' or @classid = '259']",
                nsPrefix);
            // Same as RemoveHardwareObjects but keeps classes 307 and 415.
            return RemoveSelectedNodes(cifXml, nsMgr, cctQuery);
        }



        /// <summary>
        /// Removes advanced objects in the cif not supported by 10.1.PI.
        /// </summary>
        /// <param name="cifXml">Cif</param>
        /// <param name="nsPrefix">ns prefix</param>
        /// <param name="nsMgr">Prefix</param>
        /// <returns>Number removed</returns>
        public static int RemoveAdvancedObjects(XmlDocument cifXml, string nsPrefix, XmlNamespaceManager nsMgr)
        {
            // schedule, notification_class, program_change, pid, filter
            string cctQuery =
                string.Format("/{0}:objects/{0}:object[@classid = '155' or @classid = '161' or @classid = '218' or @classid = '263' or @classid = '313']",
                    nsPrefix);
            return RemoveSelectedNodes(cifXml, nsMgr, cctQuery);
        }

        /// <summary>
        /// Removes the 'Alarming Defined' attribute values in the cif not supported by
        /// 10.1.PI.
        /// </summary>
        /// <param name="cifXml">Cif to remove 'Alarming Defined' from</param>
        /// <param name="nsPrefix">ns prefix</param>
        /// <param name="nsMgr">Prefix</param>
        /// <returns>Number of objects removed</returns>
        public static int RemoveAlarmingDefinedAttribute(XmlDocument cifXml, string nsPrefix, XmlNamespaceManager nsMgr)
        {
            string cctQuery = string.Format("/{0}:objects/{0}:object/{0}:property[@id = '569']", nsPrefix);
            return RemoveSelectedNodes(cifXml, nsMgr, cctQuery);
        }

        /// <summary>
        /// Removes selction tree attribute values in the cif not supported by
        /// 10.1.PI: GEControlFluidFlow, Category, ClassUsers, Initialize, Modes.
        /// </summary>
        /// <param name="cifXml">Cif</param>
        /// <param name="nsPrefix">ns prefix</param>
        /// <param name="nsMgr">Prefix</param>
        /// <returns>Number removed</returns>
        public static int RemoveSelectionAttributeValues(XmlDocument cifXml, string nsPrefix, XmlNamespaceManager nsMgr)
        {
            string cctQuery = SelectionAttributeValuesQuery(nsPrefix);
            // The two queries select disjoint properties, so running them in sequence doesn't
            // remove anything twice.
            int count = RemoveSelectedNodes(cifXml, nsMgr, cctQuery);

            // lowlimit, highlimit
            cctQuery = string.Format("/{0}:objects/{0}:object[@classid = '540']/{0}:property[@id = '3136' or @id = '3137']", nsPrefix);
            // Property removals are not counted, so this total stays 0 as well.
            count += RemoveSelectedNodes(cifXml, nsMgr, cctQuery);

            return count;
        }

        /// <summary>
        /// Retrieves the query to remove potentially unsupported selection tree attributes
        /// </summary>
        /// <param name="nsPrefix">ns prefix</param>
        /// <returns>cct query</returns>
        public static string SelectionAttributeValuesQuery(string nsPrefix)
        {
            // Reliable value control, Direct/Reverse Acting, Low Limit, High Limit, AutoMode Delay Timer
            // class_uses, category, class_users, init, includes GPD for 4621 but no 4622
            return string.Format("/{0}:objects/{0}:object[@classid = '575']/{0}:property[@id = '3894' or @id = '3926' or @id = '3927' or @id = '6001' or @id = '3383' or @id = '3384']", nsPrefix);
        }

        /// <summary>
        /// Removes selected nodes from the given XmlDocument
        /// </summary>
        /// <param name="doc">Cif to remove nodes from</param>
        /// <param name="nsMgr">Prefix</param>
        /// <param name="query">Query to search for nodes by</param>
        /// <returns>Number of nodes removed</returns>
        private static int RemoveSelectedNodes(XmlDocument doc, XmlNamespaceManager nsMgr, string query)
        {
            int count = 0;
            // The matches are copied to a list first, so removing nodes inside the loop doesn't change the
            // list being iterated.
            XmlNodeList nodeList = doc.SelectNodes(query, nsMgr);

            foreach (XmlNode node in nodeList.Cast<XmlNode>().ToList())
            {
                // The count is compared by qualified name, so elements carrying a prefix such as
                // "x:object" are removed but not counted.
                if (node.NodeType == XmlNodeType.Element && node.Name == "object")
                {
                    count++;
                }
                // Each removed node takes all its children with it.
                node.ParentNode.RemoveChild(node);
            }

            return count;
        }
    }
}
