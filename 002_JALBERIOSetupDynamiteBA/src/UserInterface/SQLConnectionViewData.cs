/*
 * Settings for an SQL connection view. The constructor stores the supported version and sets
 * defaults: no SQL Express install, uninstall on, no remote, server selectable. A tab containing
 * it makes the upgrade strategies accept SQL parameters and disable SqlExpress.
 */
using JALBERIO.Setup.Stick.SQL;

namespace JALBERIO.Setup.DynamiteBA.UserInterface {
    public class SQLConnectionViewData : IViewData {
        public enum RemoteType { No, ServerOnly, Yes }

        public bool InstallSqlExpress;
        public bool Uninstall;
        public RemoteType Remote;

        public bool SqlBrowserServiceRequired,
            TcpIpProtocolRequired,
            CanSelectServer;
        public SqlVersionCompare SupportedSql { get; private set; } 

        public SQLConnectionViewData(SqlVersionCompare SupportedSql) {
            this.SupportedSql = SupportedSql;

            InstallSqlExpress = false;
            Uninstall = true;
            Remote = RemoteType.No;
            SqlBrowserServiceRequired = false;
            TcpIpProtocolRequired = false;
            CanSelectServer = true;
        }
    }
}
