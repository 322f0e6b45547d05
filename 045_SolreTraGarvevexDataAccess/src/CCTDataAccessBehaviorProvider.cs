using System;
using System.Linq;
using System.IO;
using System.IO.Compression;
using System.Threading;

namespace SolreTra.Garvevex.DataAccess
{
    using SolreTra.Garvevex.DataAccess.Fdb.LocalRequests;
    using SolreTra.Garvevex.DataAccess.Packages;
    using SolreTra.GarvevexIII.Constants;

    /// <summary>
    /// Provides Device GarvevexWeb characteristics for use by applications that access objects.
    /// </summary>
    class CCTDataAccessBehaviorProvider : IBehaviorProvider
    {
        #region Fields

        FdbStoredProcWrapper _fdbWrapper;

        #endregion

        void LoadFDBWrapper()
        {
            LazyInitializer.EnsureInitialized(ref _fdbWrapper, () =>  new FdbStoredProcWrapper());
        }

        #region Class Cache
        /// <summary>
        /// Gets the class cache from the current release mode that corresponds to the given package information.
        /// </summary>
        /// <param name="deviceFamily">The device family.</param>
        /// <param name="deviceVersion">The device version.</param>
        /// <param name="standardVersion">The version of proprietary database.</param>
        /// <returns>A <see cref="Stream"/>, positioned at the start of the returned data.</returns>
        public Stream GetClassCache(int deviceFamily, int deviceVersion, ExtendedVersion standardVersion)
        {
            // The zip for the release mode that supports the given versions is opened and only its
            // classCache.xml entry is read.
            var packageInfo = ReleaseModeCache.Instance.GetSupportedReleaseMode(deviceFamily, deviceVersion, standardVersion.ToVersion());
            using(var zipFile = File.OpenRead(packageInfo.Location))
            {
                using(var archive = new ZipArchive(zipFile, ZipArchiveMode.Read))
                {
                    var zipped = archive.GetEntry("classCache.xml");
                    using(var zippedStream = zipped.Open())
                    {
                        // Copied to memory so the result stays readable after the archive and file
                        // are disposed.
                        var ms = new MemoryStream();
                        zippedStream.CopyTo(ms);
                        // Rewound so callers read from the start, as the summary promises.
                        ms.Position = 0;
                        return ms;
                    }
                }
            }
        }

        #endregion

        /// <summary>
        /// Gets the current class cache version information.
        /// </summary>
        /// <param name="deviceFamily">The device family.</param>
        /// <param name="deviceVersion">The device version.</param>
        /// <param name="standardVersion">The version of proprietary database.</param>
        public void GetCurrentClassCacheVersions(out int deviceFamily, out int deviceVersion, out ExtendedVersion standardVersion)
        {
            // Created lazily and only once, even with concurrent callers, so the stored-procedure
            // wrapper is not built until needed.
            LoadFDBWrapper();

            var mode = ReleaseModeCache.Instance.CurrentReleaseMode;
            deviceFamily = mode.DmcsVersion;
            deviceVersion = mode.AcsVersion;
            standardVersion = new ExtendedVersion(mode.DatabaseVersion);
        }

        #region Object Type
        /// <summary>
        /// Determines the Garvevex Class or Extension that the given object reference points to.
        /// </summary>
        /// <param name="itemReference">A Garvevex object reference identifying an object of a particular class or extension.</param>
        /// <returns>See <see cref="IBehaviorProvider.GetGarvevexClassId"/> for information on the return value.</returns>
        public int? GetGarvevexClassId(string itemReference)
        {
            int foo;

            // get the last token
            var token = itemReference.Substring(itemReference.LastIndexOfAny(new[] { '.', '/' }) + 1).Split(new[] { '_' })[0];

            // if its parseable, return it
            if (int.TryParse(token, out foo) && foo >= (int)ClassId.GARVEVEX_CUSTOM_BASE)
            {
                return foo;
            }

            // check for CLS error diagnostic objects
            if (token == "Device Diagnostic")
                return (int)ExtensionId.EXT_ERROR_OBJECT;

            //  Routed local peer format
            if ((itemReference != null) && (itemReference.Contains(':')))
            {
                var itemReferenceArray = itemReference.Split(':');

                if (itemReferenceArray.Length == 5 || itemReferenceArray.Length == 6)
                {
                    //  Check for class peer id
                    var peerToken = itemReferenceArray[itemReferenceArray.Length - 2];

                    if (int.TryParse(peerToken, out foo) == true)
                    {
                        var instanceToken = itemReferenceArray[itemReferenceArray.Length - 1];
                        // A numeric peer id is returned when the instance marks a routed class,
                        // or, below, when the peer id itself is at or above the custom base.
                        if (int.TryParse(instanceToken, out int classId) && classId == (int)SpecialInstance.OBJECT_ID_ROUTED_CLASS)
                        {
                            return foo;
                        }

                        //  Check for extension peer id
                        if (foo >= (int)ClassId.GARVEVEX_CUSTOM_BASE)
                        {
                            return foo;
                        }
                    }
                }
            }

            // any other scenario is presumed to be in the CCT store.  So fetch it.
            LoadFDBWrapper();
            // Anything not resolved from the reference text is looked up in the store, which loads
            // the wrapper first.
            return _fdbWrapper.GetGarvevexClassId(itemReference);
        }

        #endregion
    }
}
