/*
 * Caches version numbers, product type and six input/output references read from the database,
 * exposing them through read-only static properties. Initialize fills the cache once using a
 * double-checked volatile flag, while ReInitialize reloads it without taking the lock. Until one
 * of them has run, every property returns its default: null for references and the version, and
 * zero for the numeric fields.
 */
using SolreTra.Garvevex.DataAccess.DataTypes;
using SolreTra.Garvevex.DataAccess.Fdb.LocalRequests;
using System;
using System.Collections.Generic;

namespace SolreTra.Garvevex.DataAccess.LocalRequests
{
    public static class FdcStaticData
    {
        public static void Initialize(FdbStoredProcWrapper fdb)
        {
            // Checking the flag, then locking and checking again, ensures concurrent first callers
            // run the database queries only once.
            if (!initialized)
            {
                lock (syncRoot)
                {
                    if (!initialized)
                    {
                        InitializeStaticData(fdb);
                        initialized = true;
                    }
                }
            }
        }


        /// <summary>
        /// Reloads unconditionally and outside the lock, so it can run alongside readers or another
        /// reload.
        /// </summary>
        public static void ReInitialize(FdbStoredProcWrapper fdb)
        {
            InitializeStaticData(fdb);
            initialized = true;
        }


        static void InitializeStaticData(FdbStoredProcWrapper fdb)
        {
            string version = fdb.GetVersionFromDatabase(FdbVersionType.METADATA_VERSION);
            string[] elements = version.Split('.');

            databaseVersion = new Version( int.Parse(elements[0]), int.Parse(elements[1]), int.Parse(elements[2]), int.Parse(elements[3]));

            // Major and minor are joined and parsed with the configured culture, so 5.2 gives 5.2.
            databaseVersionMajorMinorDouble = double.Parse(databaseVersion.Major.ToString() + '.' + databaseVersion.Minor.ToString(),
                                                            CCTConfiguration.DefaultCulture);

            ACSversion = byte.Parse(fdb.GetVersionFromDatabase(FdbVersionType.ACS_VERSION));
            DMCSversion = byte.Parse(fdb.GetVersionFromDatabase(FdbVersionType.DMCS_VERSION));
            productType = fdb.GetProductType();

            // in one roundtrip we get what we need to initialize our statics
            List<string> refs = fdb.FDBFindItemByClass(230, /*isTask*/ true);

            // only assign the refs if we found all 6 of them
            if (refs.Count == 6)
            {
                // Positions 0 to 5 map to input float, enum, boolean, then output float, enum,
                // boolean; any other count leaves the previous values, which are null on the first
                // load.
                inputFloat = refs[0];
                inputEnum = refs[1];
                inputBoolean = refs[2];
                outputFloat = refs[3];
                outputEnum = refs[4];
                outputBoolean = refs[5];
            }
        }


        static private readonly object syncRoot = new Object();

        static Version databaseVersion;
        static double databaseVersionMajorMinorDouble;
        static byte ACSversion;
        static byte DMCSversion;
        static ProductType productType;

        static string inputBoolean;
        static string inputEnum;
        static string inputFloat;
        static string outputBoolean;
        static string outputEnum;
        static string outputFloat;

        /// <summary>
        /// Volatile, so a thread that sees true outside the lock also sees the fields written
        /// before it.
        /// </summary>
        static volatile bool initialized = false;


        public static byte ACSVersion
        {
            get
            {
                return ACSversion;
            }
        }


        public static byte DMCSVersion
        {
            get
            {
                return DMCSversion;
            }
        }


        public static Version DatabaseVersion
        {
            get
            {
                return databaseVersion;
            }
        }


        public static double DatabaseVersionMajorMinorDouble
        {
            get
            {
                return databaseVersionMajorMinorDouble;
            }
        }

        public static ProductType ProductType
        {
            get
            {
                return productType;
            }
        }

        #region statics for input/outputs

        public static string InputBoolean
        {
            get
            {
                return inputBoolean;
            }
        }


        public static string InputEnum
        {
            get
            {
                return inputEnum;
            }
        }


        public static string InputFloat
        {
            get
            {
                return inputFloat;
            }
        }


        public static string OutputBoolean
        {
            get
            {
                return outputBoolean;
            }
        }


        public static string OutputEnum
        {
            get
            {
                return outputEnum;
            }
        }


        public static string OutputFloat
        {
            get
            {
                return outputFloat;
            }
        }

        #endregion
    }
}
