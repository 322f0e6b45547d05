/*
 * Root of the UI layout: a list of tabs, empty when created, that the upgrade strategies walk.
 */
using System.Collections.Generic;

namespace JALBERIO.Setup.DynamiteBA.UserInterface {
    public class UserInterfaceData {
        public List<TabData> Tabs;

        public UserInterfaceData() {
            Tabs = new List<TabData>();
        }
    }
}
