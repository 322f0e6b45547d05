/*
 * Help content: a header string plus a key-to-text table, created empty so callers can add rows
 * directly.
 */
using System.Collections.Generic;

namespace JALBERIO.Setup.Stick.Models
{
    public class HelpModel
    {
        public string HeaderText { get; set; }

        public Dictionary<string, string> TableContent { get; private set; }

        public HelpModel()
        {
            TableContent = new Dictionary<string, string>();
        }
    }
}
