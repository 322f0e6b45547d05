/*
 * Holds the options of an SQL connection view. The supported SQL versions are fixed at
 * construction, while the flags are public fields that any holder can change.
 */
using JALBERIO.Setup.Stick;
using JALBERIO.Setup.Stick.SQL;
using JALBERIO.Setup.Stick.UI;

namespace JALBERIO.Setup.DynamiteBA.UserInterface
{
    public class SQLConnectionViewData : IViewData
    {
        public bool InstallSqlExpress;
        public bool Uninstall;
        public RemoteType Remote;
        public bool SqlBrowserServiceRequired;
        public bool TcpIpProtocolRequired;
        public bool CanSelectServer;
        public bool CanInstallRemoteOrSqlExpress;

        public SqlVersionCompare SupportedSql { get; private set; }
        
        /// <summary>
        /// Defaults are no SQL Express install, Uninstall true, Remote No, no browser service or
        /// TCP/IP requirement, CanSelectServer true and CanInstallRemoteOrSqlExpress false.
        /// </summary>
        public SQLConnectionViewData(SqlVersionCompare SupportedSql)
        {
            this.SupportedSql = SupportedSql;
            this.InstallSqlExpress = false;
            this.Uninstall = true;
            this.Remote = RemoteType.No;
            this.SqlBrowserServiceRequired = false;
            this.TcpIpProtocolRequired = false;
            this.CanSelectServer = true;
            this.CanInstallRemoteOrSqlExpress = false;
        }

        public enum RemoteType
        {
            No,
            ServerOnly,
            Yes
        }
    }
}
