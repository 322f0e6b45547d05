/*
 * A named tab holding an ordered list of view data, which is empty when created.
 */
using System.Collections.Generic;

namespace JALBERIO.Setup.DynamiteBA.UserInterface {
    public class TabData {
        public string Name { get; private set; }
        public List<IViewData> Views;

        public TabData(string Name) {
            this.Name = Name;
            this.Views = new List<IViewData>();
        }
    }
}
