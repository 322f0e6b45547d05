/*
 * Wraps the list of per-device load entries that DownloadActions produces, marked serializable and
 * tagged with the serializable-value name DeviceLoadActions.
 */
using System;
using System.Collections.Generic;
using SolreTra.Garvevex.DataAccess.DataTypes;

namespace SolreTra.Garvevex.DataAccess.Synchronization.Validation
{
    [GarvevexSerializableValue(new []{"DeviceLoadActions"})]
    [Serializable]
    public class DeviceLoadActions
    {
        public List<DeviceLoadAction> LoadActions { get; set; }
    }
}
