/*
 * Holds the fixed strings the controllers code uses to describe package contents. Packages has the
 * metadata keys and values and the names of the release, device-common, device and
 * device-interface packages; Features has the feature names along with relative file paths grouped
 * by feature. Fields ending in Key are keys, and the values they pair with sit beside them, such
 * as PackageDomainKey "domain" with PackageControlDomainValue "control". All are static readonly,
 * so they are read at run time rather than inlined into callers.
 */
using System;
using SolreTra.Tools.Garvevex.Objects;
using SolreTra.Tools.Useful.Xml;

namespace SolreTra.Tools.Garvevex.Applications.Controllers {
    internal static class PackageConstants {
        public static class Packages {
            public static readonly String PackageDomainKey = "domain";
            public static readonly String PackageControlDomainValue = "control";
            public static readonly String PackageTypeKey = "type";

            public static class Common {
                /// <summary>
                /// Version is a value ("3.0"), while the other two fields of Common are keys.
                /// </summary>
                public static readonly String Version = "3.0";
                public static readonly String DeviceVersionKey = "device-version";
                public static readonly String DeviceFamilyKey = "device-family";
            }

            public static class Release {
                public static readonly String Name = "release";
                public static readonly String StandardVersionKey = "standard-version";
            }

            public static class DeviceCommon {
                public static readonly String Name = "device-common";
            }

            public static class Device {
                public static readonly String Name = "device";
                public static readonly String Model = "model";
                public static readonly String DeviceType = "device-type";

                /// <summary>
                /// These are full phrases with spaces and, in one case, a slash, not
                /// identifier-style tokens.
                /// </summary>
                public static class DeviceTypes {
                    public static readonly String FEC = "FEC";
                    public static readonly String IOM = "IOM";
                    public static readonly String NetSensorActuator = "Network Sensor/Actuator";
                    public static readonly String LocalDisplay = "Local Display";
                    public static readonly String RomutecIOM = "Romutec IOM";
                    public static readonly String SmartEquipment = "Smart Equipment";
                    public static readonly String ZigBeeFieldRouter = "ZigBee Field Router";
                    public static readonly String SABusDeviceIntegration = "SA Bus Device Integration";
                }
            }

            public static class DeviceInterface {
                public static readonly String Name = "device-interface";
                public static readonly String InterfaceName = "interface-name";
                public static readonly String InterfaceRevision = "interface-revision";
                public static readonly String VendorId = "vendor-id";
            }
        }

        public static class Features {
            public static class Fixes {
                public static readonly String FeatureName = "fixes";
            }

            public static class ClassCache {
                public static readonly String FeatureName = "classcache";
                public static readonly String ClassCacheXmlPath = "classCache.xml";
            }

            public static class Translations {
                public static readonly String FeatureName = "translations";
            }

            public static class DefaultApplication {
                public static readonly String FeatureName = "default-application";
                public static readonly String DefaultCafXmlPath = "default.caf.xml";
            }

            public static class DeviceInfo {
                public static readonly String FeatureName = "device-info";
                /// <summary>
                /// Ends in a slash, so a file name can be appended directly; adding another
                /// separator would double it.
                /// </summary>
                public static readonly String ImagesPath = "images/";
                /// <summary>
                /// A dot-named file, like Any.PluginsFile.
                /// </summary>
                public static readonly String ImageBuildsFile = ".builds";
                /// <summary>
                /// DeviceInfo and GenericInterfaceInfo both use "info.xml" but in separate fields,
                /// so changing one leaves the other as it is.
                /// </summary>
                public static readonly String InfoXmlPath = "info.xml";
            }

            public static class GenericInterfaceInfo {
                public static readonly String FeatureName = "generic-interface-info";
                public static readonly String InfoXmlPath = "info.xml";
            }

            public static class Validations {
                public static readonly String FeatureName = "validations";
            }

            public static class Signals {
                public static readonly String FeatureName = "signals";
            }

            public static class SystemTypes {
                public static readonly String FeatureName = "system-types";
            }

            /// <summary>
            /// Groups the entries that are not tied to a single feature.
            /// </summary>
            public static class Any {
                public static readonly String PluginsFile = ".plugins";
            }
        }
    }
}
