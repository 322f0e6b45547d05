/*
 * Root of the interface description: a public list of tabs that the constructor creates empty, so
 * callers can add tabs without a null check.
 */
using JALBERIO.Setup.Stick;
using JALBERIO.Setup.Stick.UI;
using System.Collections.Generic;

namespace JALBERIO.Setup.DynamiteBA.UserInterface
{
    public class UserInterfaceData
    {
        public List<TabData> Tabs;

        public UserInterfaceData()
        {
            Tabs = new List<TabData>();
        }
    }
}
