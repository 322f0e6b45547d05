/*
 * Memoizes, per model name and set of resource identifiers, a delegate that builds a provisioning
 * package stream.
 */
using SolreTra.Tools.Garvevex.DeviceLoading.SABusProvisioning;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace SolreTra.Tools.Garvevex.DeviceLoading
{
    internal class SABusProvisioningCache
    {
        /// <summary>
        /// Only the delegate is cached; each call writes a fresh package into a new buffer and
        /// rewinds it to position 0 so readers start at the beginning. The delegate captures the
        /// packager from the first request for a key, so later packagers with the same key reuse
        /// it.
        /// </summary>
        public Func<Stream> GetLoader(ProvisioningPackager packager, string modelName)
        {
            string key = GetKey(packager, modelName);

            Func<Stream> loader;
            if (Cache.TryGetValue(key, out loader))
                return loader;

            loader = () =>
            {
                var ms = ProvisioningPackager.CreateBuffer();
                packager.WritePackage(modelName, ms);
                ms.Position = 0;
                return ms;
            };
            Cache.Add(key, loader);
            return loader;
        }

        internal string GetKey(ProvisioningPackager packager, string modelName)
        {
            // Sorting makes resource order irrelevant: model M with resources B and A gives the
            // key M:A,B.
            return modelName + ":" + string.Join(",", packager.Resources.OrderBy(r => r.Identifier).Select(r => r.Identifier));
        }

        private Dictionary<string, Func<Stream>> Cache = new Dictionary<string, Func<Stream>>();
    }
}
