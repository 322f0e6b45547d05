using SolreTra.Garvevex.DataAccess.ClassExtensions;
using SolreTra.Garvevex.DataAccess.Fdb.LocalRequests;
using SolreTra.Garvevex.DataAccess.Packages;
using SolreTra.GarvevexIII.Constants;
using SolreTra.GarvevexIII.Objects;
using System;
using System.IO;
using System.IO.Compression;
using System.Threading;

namespace SolreTra.Garvevex.DataAccess
{
    internal class CCTDataAccessBehaviorProvider : IBehaviorProvider
    {
        /// <summary>
        /// This instance number marks an item reference whose class stands in the next-to-last
        /// field.
        /// </summary>
        private const int SystemDefinedInstance = 4194303;

        FdbStoredProcWrapper _fdbWrapper;

        void LoadFDBWrapper()
        {
            // The wrapper is created once, on first use, and shared by later calls on this
            // instance.
            LazyInitializer.EnsureInitialized(ref _fdbWrapper, () =>
            {
                return new FdbStoredProcWrapper();
            });
        }

        /// <summary>
        /// Gets the class cache.
        /// </summary>
        /// <param name="deviceFamily">The device family.</param>
        /// <param name="deviceVersion">The device version.</param>
        /// <param name="standardVersion">The standard version.</param>
        /// <returns></returns>
        public Stream GetClassCache(int deviceFamily, int deviceVersion, ExtendedVersion standardVersion)
        {
            ReleaseModePackageInfo mode = ReleaseModeCache.Instance.GetSupportedReleaseMode(deviceFamily, deviceVersion, standardVersion.ToVersion());
            // mode.Location must name a zip package that holds a classCache.xml entry; if the
            // entry is missing, GetEntry returns null and Open throws.
            using (var fsClassCachePackage = File.OpenRead(mode.Location))
            {
                using (var z = new ZipArchive(fsClassCachePackage, ZipArchiveMode.Read))
                {
                    var classCacheEntry = z.GetEntry("classCache.xml");
                    using (var str = classCacheEntry.Open())
                    {
                        // The entry is copied into memory so the returned stream stays readable
                        // after the zip and file are disposed; the caller owns it.
                        var ms = new MemoryStream();
                        str.CopyTo(ms);
                        // Rewinding lets the caller read from the start.
                        ms.Position = 0;
                        return ms;
                    }
                }
            }
        }

        /// <summary>
        /// 	Gets the current class cache versions.
        /// </summary>
        /// <param name="deviceFamily">The device family.</param>
        /// <param name="deviceVersion">The device version.</param>
        /// <param name="standardVersion">The standard version.</param>
        public void GetCurrentClassCacheVersions(out int deviceFamily, out int deviceVersion, out ExtendedVersion standardVersion)
        {
            LoadFDBWrapper();
            ReleaseModePackageInfo mode = ReleaseModeCache.Instance.CurrentReleaseMode;
            deviceFamily = mode.DmcsVersion;
            deviceVersion = mode.AcsVersion;
            standardVersion = new ExtendedVersion(mode.DatabaseVersion);
        }

        /// <summary>
        /// Gets the garvevex class id.
        /// </summary>
        /// <param name="itemReference">The item reference.</param>
        /// <returns>
        /// Returns the class corresponding to the specified itemReference.
        /// </returns>
        /// <remarks>
        /// <para>
        /// The function first looks for the class associated with an Item Reference by going through the list of predefined items.
        /// If not found, the function continues by retrieving the class from MSP_getClassIDFromItemReference (using the famous good old SP).
        /// </para>
        /// </remarks>
        public int? GetGarvevexClassId(string itemReference)
        {
            int classId;

            //Strip the path and take the class.
            string className = itemReference.Substring(itemReference.LastIndexOfAny(new[] { '.', '/' }) + 1).Split('_')[0];

            // Only numeric names in the extended range are returned directly; smaller numbers fall
            // through to the later checks.
            if (int.TryParse(className, out classId) && classId >= (int)ClassId.NonSpecific_ExtendedRangeStart)
            {
                return classId;
            }
            
            //TS 350 I/F special cases: JALBERIO kept old class id as "system defined" and changed only the object instance number.
            //      In both cases, the class = "Device Diagnostic" (255), and obj instance = 4194303, which is the instance corresponding to class 128 and above.
            if (className == "Device Diagnostic")
                return (int)ClassId.Device_Diagnostic;

            //Here, the itemRef is in the form FC.AEAlarmMonitoring_Classic_1 / [FC]:\AEAlarmMonitoring_Classic_1:0:128:4194303
            // OBACnet: etc
            var pieces = itemReference.Split(':');
            // Only references split into five or six colon-separated fields are parsed here; for
            // example "...:0:128:4194303" gives class 128 from the next-to-last field.
            if (pieces.Length == 5 || pieces.Length == 6)
            {
                className = pieces[pieces.Length - 2];
                if (int.TryParse(className, out classId))
                {
                    //in this case we have forced prop type, because the property should remain 0, which stands for defined class.
                    string propType = pieces[pieces.Length - 1];

                    int itemPropType;
                    // A last field equal to SystemDefinedInstance confirms the class taken from
                    // the field before it, whatever its range.
                    if (int.TryParse(propType, out itemPropType)
                        //itemtypeM refers to propId, not prpTyp
                        && itemPropType == SystemDefinedInstance)
                    {
                        // the class is after propId
                        return classId;
                    }

                    // itemRef in the form ..... :0:128:propId(0 etc).
                    // this one is an exception case
                    //BACnet-server-1:......AEAlarmMonitoring_Classic_1:0:128:0
                    if (classId >= ClassId.NonSpecific_ExtendedRangeStart.AsUShort())
                    {
                        // Without that marker, the class is accepted only in the extended range;
                        // others go to the stored procedure.
                        return classId;
                    }
                }
            }

            // Every other reference is resolved by the database lookup, which may return null.
            LoadFDBWrapper();
            return _fdbWrapper.GetGarvevexClassId(itemReference);
        }
    }

    
}
