/*
 * Carries one file's identifier with its stream loader, optional length, version, excuse flags and
 * required flag, where the identifier is fixed at construction and the rest can be set within the
 * assembly.
 */
using System;
using System.IO;
using SolreTra.Tools.Garvevex.DeviceMessaging;

namespace SolreTra.Tools.Garvevex.DeviceLoading
{
    internal class FileObjectContainer
    {
        public FileObjectContainer(FileOid fileID)
        {
            FileID = fileID;
        }

        public FileOid FileID { get; }
        public Func<Stream> Loader { get; internal set; }
        public long? DataLength { get; internal set; }
        public Version Version { get; internal set; }
        public PlanExcuseType Excuses { get; internal set; }
        public bool Required { get; internal set; }
    }
}
