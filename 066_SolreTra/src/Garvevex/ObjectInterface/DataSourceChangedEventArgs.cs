/*
 * Carries one flag, set at construction, that tells handlers of a data source change whether the
 * device was demoted.
 */
using System;

namespace SolreTra.Garvevex.ObjectInterface {

    public class DataSourceChangedEventArgs : EventArgs
    {
        public bool DeviceDemoted { get; private set; }
        public DataSourceChangedEventArgs(bool deviceDemoted)
        {
            this.DeviceDemoted = deviceDemoted;
        }
    }
}
