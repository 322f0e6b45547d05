/*
 * Holds the choices for a connection: whether to install, an archive database name, the chosen
 * SSRS instance and credential. It also holds the list of local SSRS instances, which is detected
 * once when the model is built.
 */
using JALBERIO.Setup.Stick.Validation.Attributes;
using System.Collections.Generic;
using SQL = JALBERIO.Setup.Stick.SQL;

namespace JALBERIO.Setup.Stick.Models
{
    public class MarsConnectionModel
    {
        public bool InstallMars { get; set; }

        [AlphaNumeric("Invalid archive name format")]
        public string SctArchiveDatabase { get; set; }

        public IEnumerable<SQL.SqlServerInstance> SsrsInstances { get; private set; }
        public SQL.SqlServerInstance SsrsInstance { get; set; }
        public SQL.SqlCredential Credential { get; set; }

        public MarsConnectionModel()
        {
            SsrsInstances = new SQL.SsrsDetector().DetermineLocalSsrsInstances();
        }
    }
}
