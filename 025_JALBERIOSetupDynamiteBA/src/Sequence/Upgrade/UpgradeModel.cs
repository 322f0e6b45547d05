/*
 * Read-only holder pairing the detected SQL Server instances with the environment; both are set
 * once in the constructor.
 */
using JALBERIO.Setup.Stick;
using JALBERIO.Setup.Stick.SQL;
using System;
using System.Collections.Generic;

namespace JALBERIO.Setup.DynamiteBA.Sequence.Upgrade
{
    public class UpgradeModel
    {
        public UpgradeModel(List<SqlServerInstance> SqlInstances, IEnvironment Environment)
        {
            this.SqlInstances = SqlInstances;
            this.Environment = Environment;
        }

        public List<SqlServerInstance> SqlInstances { get; private set; }
        public IEnvironment Environment { get; private set; }
    }
}
