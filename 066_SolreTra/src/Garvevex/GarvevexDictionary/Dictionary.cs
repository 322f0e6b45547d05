using System;
using System.Runtime.InteropServices;
using System.Text;
using SolreTra.GarvevexIII.Diagnostics;

namespace SolreTra.Garvevex.GarvevexDictionary
{
    /// <summary>
    /// This class locates a dictionary attached to an MBal that should reside at "localhost". 
    /// Both the MBal Dictionary properties user interface and the Dictionary class function 
    /// set for Pascal programs reference this dictionary. 
    /// </summary>
    /// <remarks> 
    /// Since the Dictionary class function set is used to access both the currently running dictionary and 
    /// dictionary files stored on disk, you should make sure there is a dictionary already running or that you 
    /// close the open dictionary that just resides on disk with the CloseDictionary function.
    /// </remarks>
    public class Dictionary
    {
        /// <summary>
        /// Created lazily by Instance; the static reference keeps the instance alive, so its
        /// finalizer only runs at process shutdown.
        /// </summary>
        private static Dictionary InternalInstance;
        /// <summary>
        /// True only when this instance opened the dictionary itself, so the finalizer never closes
        /// one another process had open.
        /// </summary>
        private readonly bool dictOpenedByDictionaryClass;
        /// <summary>
        /// Capacity of the StringBuilder handed to getDictStr; longer text cannot be returned
        /// whole.
        /// </summary>
        private const int DictStrlen = 128;

        public Dictionary()
        {
            // Opens the dictionary only when none is running already; an already open dictionary
            // is reused and left open.
            if (!CheckConnection())
            {
                // Any failure to load or call the native library is swallowed, leaving the
                // instance unconnected rather than throwing from the constructor.
                try
                {
                    if (OreMce.OpenDictionary() == 1)
                    {
                        dictOpenedByDictionaryClass = true;
                    }
                }
                catch (Exception)
                {
                }
            }
        }

        /// <summary>
        /// Closes only the dictionary this instance opened, matching the flag set in the
        /// constructor.
        /// </summary>
        ~Dictionary()
        {
            if (dictOpenedByDictionaryClass)
            {
                OreMce.CloseDictionary();
            }
        }

        public static Dictionary Instance
        {
            // Not synchronized: two threads racing here can each construct an instance, and each
            // may open the dictionary.
            get { return InternalInstance ?? (InternalInstance = new Dictionary()); }
        }

        public bool CheckConnection()
        {
            // Only the low 16 bits of the native result are compared, so a result of 0x10001 also
            // reads as open.
            return (ushort)OreMce.IsDictionaryOpen() == 1;
        }

        public string GetDictStr(int setid, int enumid)
        {
            // Starts empty with room for DictStrlen characters; the native call writes the text
            // into this buffer.
            var enumText = new StringBuilder(string.Empty, DictStrlen);
            OreMce.getDictStr(setid, enumid, enumText);
            return enumText.ToString();
        }

        /// <summary>
        /// Native entry points; CharSet.Auto marshals strings as Unicode on Windows.
        /// </summary>
        private class OreMce
        {
            private const string OsWin32DllName = "MSEA_Supv.dll";
            /// <summary>
            /// Gets the dictionary string.
            /// </summary>
            /// <returns>The dictionary string.</returns>
            /// <param name="nSetNum">N set number.</param>
            /// <param name="nEnumVal">N enum value.</param>
            /// <param name="enumText">Enum text.</param>
            [DllImport(OsWin32DllName, EntryPoint = "getDictStr", CharSet = CharSet.Auto)]
            public static extern int getDictStr(int nSetNum, int nEnumVal, StringBuilder enumText);

            /// <summary>
            /// Determines whether this instance is dictionary open.
            /// </summary>
            /// <returns>The dictionary open.</returns>
            [DllImport(OsWin32DllName, EntryPoint = "IsDictionaryOpen", CharSet = CharSet.Auto)]
            public static extern int IsDictionaryOpen();

            /// <summary>
            /// Opens the dictionary.
            /// </summary>
            /// <returns>The dictionary.</returns>
            [DllImport(OsWin32DllName, EntryPoint = "OpenDictionary", CharSet = CharSet.Auto)]
            public static extern int OpenDictionary();

            /// <summary>
            /// Closes the dictionary.
            /// </summary>
            [DllImport(OsWin32DllName, EntryPoint = "CloseDictionary", CharSet = CharSet.Auto)]
            public static extern void CloseDictionary();
        }
    }

}
