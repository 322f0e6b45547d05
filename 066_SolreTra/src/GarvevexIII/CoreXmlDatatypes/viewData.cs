/*
 * viewData is an XML root element in the Core namespace holding a single child, either an object
 * element or an error element. EnumConvert translates the program's own type codes into BACnet
 * terms: a node type becomes a class category, and a product-specific class id becomes the generic
 * object-type class id. Both conversions are plain switches with a fallback. An unknown input gets
 * a default category or comes back unchanged instead of failing.
 */
using System;
using System.Globalization;
using System.Xml.Serialization;
using SolreTra.GarvevexIII.Constants;
using SolreTra.GarvevexIII.CoreXmlDatatypes;
using log4net;

namespace SolreTra.GarvevexIII.CoreXmlDatatypes
{
    #region Core xml types

    #region viewData

    /// <summary>
    /// Type and root element use the same Core namespace as uniquePropTimeProp.
    /// </summary>
    [XmlType(Namespace = "http://solretra.com/GarvevexIII/2002/3/Core"),
    XmlRoot(Namespace = "http://solretra.com/GarvevexIII/2002/3/Core", IsNullable=false)]
    public class viewData
    {
        [XmlElement("object", Type = typeof(@object))]
        [XmlElement("error", Type = typeof(error))]
        public object Item;
    }

    #endregion

    #endregion
}

namespace SolreTra.GarvevexIII.Constants
{
    #region BACnetConstants

    /// <summary>
    /// Stateless; both conversions are static switches with no shared data.
    /// </summary>
    public class EnumConvert
    {
        /// <summary>
        /// Converts the node type to a BACnet class category.
        /// </summary>
        /// <param name="type">The node type to translate.</param>
        /// <returns>The converted class category.</returns>
        public static ClassCategory ToBACNetClassCategory(nodeType type)
        {
            ClassCategory result;

            // Any node type without a case falls to CC_STANDARD_OBJECT. Example: nodeType.navList
            // gives CC_USER_VIEW, and nodeType.server gives CC_SERVER_DEVICE.
            switch (type)
            {
                case nodeType.device:
                    result = ClassCategory.CC_SUPERVISORY_CONTROLLER;
                    break;
                case nodeType.integration:
                    result = ClassCategory.CC_INTEGRATION_NODE;
                    break;
                case nodeType.controller:
                    result = ClassCategory.CC_FIELD_CONTROLLER;
                    break;
                case nodeType.point:
                    result = ClassCategory.CC_FIELD_POINT;
                    break;
                case nodeType.site:
                    result = ClassCategory.CC_SITE;
                    break;
                case nodeType.navList:
                    result = ClassCategory.CC_USER_VIEW;
                    break;
                case nodeType.server:
                    result = ClassCategory.CC_SERVER_DEVICE;
                    break;
                default:
                    result = ClassCategory.CC_STANDARD_OBJECT;
                    break;
            }

            return result;
        }


        public static ClassId TotBACnetObjectType(ClassId classId)
        {
            // Starting from the input means any class id without a case is returned exactly as it
            // came in.
            ClassId tempClassId = classId;

            switch (classId)
            {
                // Multi-State Value (or Series)
                case ClassId.CID_FPOINT_MULTISTATE_VAL:
                case ClassId.CID_BACNET_MULTISTATE_VALUE:
                case ClassId.CID_LPOINT_MV:
                    // Multi-state, analog and binary values each have three sources: the FPOINT,
                    // BACnet and LPOINT class ids.
                    tempClassId = ClassId.CID_OBJTYPE_MULTISTATE_VALUE;
                    break;

                // Analog Input (or Series)
                case ClassId.CID_FPOINT_ANALOG_IN:
                case ClassId.CID_TPOINT_AI:
                case ClassId.CID_NPOINT_AI:
                case ClassId.CID_XPOINT_AI:
                case ClassId.CID_VPOINT_AI:
                case ClassId.CID_BACNET_ANALOG_INPUT:
                case ClassId.CID_LPOINT_AI:
                    // Example: CID_TPOINT_AI and CID_LPOINT_AI both give CID_OBJTYPE_ANALOG_INPUT,
                    // so which family the point came from cannot be recovered from the result.
                    tempClassId = ClassId.CID_OBJTYPE_ANALOG_INPUT;
                    break;

                // Binary Input (or Series)
                case ClassId.CID_FPOINT_BINARY_IN:
                case ClassId.CID_TPOINT_BI:
                case ClassId.CID_NPOINT_BI:
                case ClassId.CID_XPOINT_BI:
                case ClassId.CID_VPOINT_BI:
                case ClassId.CID_BACNET_BINARY_INPUT:
                case ClassId.CID_LPOINT_BI:
                    tempClassId = ClassId.CID_OBJTYPE_BINARY_INPUT;
                    break;

                // Analog Output (or Series)
                case ClassId.CID_FPOINT_ANALOG_OUT:
                case ClassId.CID_TPOINT_AO:
                case ClassId.CID_NPOINT_AO:
                case ClassId.CID_XPOINT_AO:
                case ClassId.CID_VPOINT_AO:
                case ClassId.CID_BACNET_ANALOG_OUTPUT:
                case ClassId.CID_LPOINT_AO:
                    tempClassId = ClassId.CID_OBJTYPE_ANALOG_OUTPUT;
                    break;

                // Binary Output (or Series)
                case ClassId.CID_FPOINT_BINARY_OUT:
                case ClassId.CID_TPOINT_BO:
                case ClassId.CID_NPOINT_BO:
                case ClassId.CID_XPOINT_BO:
                case ClassId.CID_VPOINT_BO:
                case ClassId.CID_BACNET_BINARY_OUTPUT:
                case ClassId.CID_LPOINT_BO:
                    tempClassId = ClassId.CID_OBJTYPE_BINARY_OUTPUT;
                    break;

                // Multi-State Input (or Series)
                case ClassId.CID_FPOINT_MULTISTATE_IN:
                case ClassId.CID_TPOINT_MI:
                case ClassId.CID_NPOINT_MI:
                case ClassId.CID_XPOINT_MI:
                case ClassId.CID_VPOINT_MI:
                case ClassId.CID_BACNET_MULTISTATE_INPUT:
                    tempClassId = ClassId.CID_OBJTYPE_MULTISTATE_INPUT;
                    break;

                // Multi-State Output (or Series)
                case ClassId.CID_FPOINT_MULTISTATE_OUT:
                case ClassId.CID_TPOINT_MO:
                case ClassId.CID_NPOINT_MO:
                case ClassId.CID_XPOINT_MO:
                case ClassId.CID_VPOINT_MO:
                case ClassId.CID_BACNET_MULTISTATE_OUTPUT:
                    tempClassId = ClassId.CID_OBJTYPE_MULTISTATE_OUTPUT;
                    break;

                // Pulse Input (or Series)
                case ClassId.CID_FPOINT_PULSE_IN:
                case ClassId.CID_TPOINT_PULSE_CONVERTER:
                case ClassId.CID_ACCUMULATOR:
                case ClassId.CID_LPOINT_PC:
                    // Pulse-input classes, including CID_TPOINT_PULSE_CONVERTER and CID_LPOINT_PC,
                    // become the accumulator object type.
                    tempClassId = ClassId.CID_OBJTYPE_ACCUMULATOR;
                    break;

                // Trend Log
                case ClassId.CID_FPOINT_TREND_LOG:
                case ClassId.CID_BACNET_TREND_LOG:
                    // Trend log and calendar map only their FPOINT and BACnet class ids.
                    tempClassId = ClassId.CID_OBJTYPE_TREND_LOG;
                    break;

                // Calendar
                case ClassId.CID_FPOINT_CALENDAR:
                case ClassId.CID_BACNET_CALENDAR:
                    tempClassId = ClassId.CID_OBJTYPE_CALENDAR;
                    break;

                // Analog Value (or Series)
                case ClassId.CID_FPOINT_ANALOG_VAL:
                case ClassId.CID_BACNET_ANALOG_VALUE:
                case ClassId.CID_LPOINT_AV:
                    tempClassId = ClassId.CID_OBJTYPE_ANALOG_VALUE;
                    break;

                // Binary Value (or Series)
                case ClassId.CID_FPOINT_BINARY_VAL:
                case ClassId.CID_BACNET_BINARY_VALUE:
                case ClassId.CID_LPOINT_BV:
                    tempClassId = ClassId.CID_OBJTYPE_BINARY_VALUE;
                    break;

                // Device
                case ClassId.CID_SUPV_DEVICE:
                case ClassId.CID_FIELD_DEVICE:
                case ClassId.CID_NPOINT_DEVICE:
                case ClassId.CID_LPOINT_DEVICE:
                case ClassId.CID_LPOINT_ROUTER:
                case ClassId.CID_LPOINT_GATEWAY:
                case ClassId.CID_REMOTE_DEVICE:
                    // Routers, gateways and remote devices are folded into the device object type
                    // together with supervisory and field devices.
                    tempClassId = ClassId.CID_OBJTYPE_DEVICE;
                    break;

                // Event Enrollment
                case ClassId.CID_EVENT_ENROLLMENT:
                case ClassId.CID_BACNET_EVENT_ENROLLMENT:
                    tempClassId = ClassId.CID_OBJTYPE_EVENT_ENROLLMENT;
                    break;

                // Group
                case ClassId.CID_GROUP:
                case ClassId.CID_BACNET_GROUP:
                    tempClassId = ClassId.CID_OBJTYPE_GROUP;
                    break;

                // Proprietary object types
                case ClassId.CID_PROPRIETARY_130:
                case ClassId.CID_PROPRIETARY_130_EXT:
                    // The plain and _EXT class ids of a proprietary number map to the same object
                    // type; 131 and 132 below follow the same pattern.
                    tempClassId = ClassId.CID_OBJTYPE_PROPRIETARY_130;
                    break;

                case ClassId.CID_PROPRIETARY_131:
                case ClassId.CID_PROPRIETARY_131_EXT:
                    tempClassId = ClassId.CID_OBJTYPE_PROPRIETARY_131;
                    break;

                case ClassId.CID_PROPRIETARY_132:
                case ClassId.CID_PROPRIETARY_132_EXT:
                    tempClassId = ClassId.CID_OBJTYPE_PROPRIETARY_132;
                    break;

                // Schedule
                case ClassId.CID_SCHEDULE:
                case ClassId.CID_BACNET_SCHEDULE:
                    tempClassId = ClassId.CID_OBJTYPE_SCHEDULE;
                    break;

                // Loop
                case ClassId.CID_LOOP:
                    // Loop and program each have a single source class id.
                    tempClassId = ClassId.CID_OBJTYPE_LOOP;
                    break;

                // Notification Class
                case ClassId.CID_NOTIFICATION_CLASS:
                case ClassId.CID_BACNET_NOTIFICATION_CLASS:
                    tempClassId = ClassId.CID_OBJTYPE_NOTIFICATION_CLASS;
                    break;

                // Program
                case ClassId.CID_PROGRAM:
                    tempClassId = ClassId.CID_OBJTYPE_PROGRAM;
                    break;

                // Averaging
                case ClassId.CID_BACNET_AVERAGING:
                case ClassId.CID_AVERAGING:
                    tempClassId = ClassId.CID_OBJTYPE_AVERAGING;
                    break;

                // Life Safety Point
                case ClassId.CID_BACNET_LIFE_SAFETY_POINT:
                    // Life-safety point and zone are reached only from their BACnet class ids.
                    tempClassId = ClassId.CID_OBJTYPE_LIFE_SAFETY_POINT;
                    break;

                // Life Safety Zone
                case ClassId.CID_BACNET_LIFE_SAFETY_ZONE:
                    tempClassId = ClassId.CID_OBJTYPE_LIFE_SAFETY_ZONE;
                    break;

                // File
                case ClassId.CID_FILE:
                    tempClassId = ClassId.CID_OBJTYPE_FILE;
                    break;

                case ClassId.CID_PROPRIETARY_138_A:
                case ClassId.CID_PROPRIETARY_138_B:
                case ClassId.CID_PROPRIETARY_138_C:
                    // Three class ids, A, B and C, share the proprietary 138 object type.
                    tempClassId = ClassId.CID_OBJTYPE_PROPRIETARY_138;
                    break;

            }

            // Either the mapped object-type class id or the untouched input.
            return tempClassId;
        }
    }

    #endregion
}
