/*
 * View data that carries only the supported SQL version comparison, which is set once in the
 * constructor.
 */
using JALBERIO.Setup.Stick.SQL;

namespace JALBERIO.Setup.DynamiteBA.UserInterface
{
    public class MarsConnectionViewData : IViewData
    {
        public SqlVersionCompare SupportedSql { get; private set; }
        public MarsConnectionViewData(SqlVersionCompare SupportedSql)
        {
            this.SupportedSql = SupportedSql;
        }        
    }
}
