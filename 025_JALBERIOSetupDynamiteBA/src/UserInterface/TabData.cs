/*
 * A named tab holding an ordered list of view data. The name is fixed, and the list starts empty
 * and stays public for adding views.
 */
using System.Collections.Generic;
using JALBERIO.Setup.Stick.UI;

namespace JALBERIO.Setup.DynamiteBA.UserInterface
{
    public class TabData
    {
        public string Name { get; private set; }

        public List<IViewData> Views;

        public TabData(string Name)
        {
            this.Name = Name;
            this.Views = new List<IViewData>();
        }
    }
}
