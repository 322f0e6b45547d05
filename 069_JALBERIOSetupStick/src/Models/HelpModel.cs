/*
 * Holds a header text and a string-to-string table; the table is created empty here and can be
 * filled but not replaced.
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
