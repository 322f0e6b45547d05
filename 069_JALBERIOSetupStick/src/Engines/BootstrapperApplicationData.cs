/*
 * Reads the BootstrapperApplicationData.xml file next to the running assembly and builds the
 * Packages list from it. LoadBundle makes two passes over the document. The first pass creates one
 * Package for each WixPackageProperties element whose type is Msi or Exe. The second pass matches
 * each WixPayloadProperties element to one of those packages by its Package id and sets
 * IsDownloadable, so it must run after the first. The static helpers read attributes and give
 * null, or false, when an attribute is absent.
 */
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Xml.XPath;

namespace JALBERIO.Setup.Stick.Engines
{
    public class BootstrapperApplicationData
    {
        /// <summary>
        /// Null until LoadBundle runs; each call replaces it with a new list.
        /// </summary>
        public List<Package> Packages { get; private set; }

        public void LoadBundle()
        {
            // The path is resolved against the folder of the executing assembly, not the working
            // directory, and OpenRead throws if the file is absent.
            var fi = new FileInfo(Path.Combine(new FileInfo(Assembly.GetExecutingAssembly().Location).Directory.FullName, "BootstrapperApplicationData.xml"));

            using (FileStream fileStream = fi.OpenRead())
            {
                Packages = new List<Package>();
                XPathDocument document = new XPathDocument(fileStream);
                XPathNavigator nav = document.CreateNavigator();
                System.Xml.XmlNamespaceManager namespaceManager = new System.Xml.XmlNamespaceManager(nav.NameTable);
                // The elements sit in this namespace, so every XPath step needs the "p" prefix
                // bound here; without it the selects match nothing.
                namespaceManager.AddNamespace("p", "http://schemas.microsoft.com/wix/2010/BootstrapperApplicationData");

                foreach (XPathNavigator packageProperties in nav.Select("/p:BootstrapperApplicationData/p:WixPackageProperties", namespaceManager))
                {
                    string type = GetAttribute(packageProperties, "PackageType");
                    string id = GetAttribute(packageProperties, "Package");
                    string displayName = GetAttribute(packageProperties, "DisplayName");
                    string description = GetAttribute(packageProperties, "Description");
                    bool isPermanent = GetYesNoAttribute(packageProperties, "Permanent");
                    string installCondition = GetAttribute(packageProperties, "InstallCondition");

                    // If the attribute is missing (null passed to long.Parse) or not numeric, the
                    // empty catch leaves the size at 0.
                    long installedSize = 0;
                    try
                    {
                        installedSize = long.Parse(GetAttribute(packageProperties, "InstalledSize"));
                    }
                    catch { }

                    // Package types other than "Msi" and "Exe" leave this null, and the package is
                    // not added.
                    Package package = null;
                    if (type == "Msi")
                    {
                        package = new MsiPackage(id, displayName, description, isPermanent, installedSize, installCondition);
                    }
                    else if (type == "Exe")
                    {
                        package = new ExePackage(id, displayName, description, isPermanent, installedSize, installCondition);
                    }

                    if (package != null)
                    {
                        Packages.Add(package);
                    }
                }
                foreach (XPathNavigator payload in nav.Select("/p:BootstrapperApplicationData/p:WixPayloadProperties", namespaceManager))
                {
                    string id = GetAttribute(payload, "Package");
                    // Only the attribute's presence counts, so even an empty DownloadUrl gives
                    // true. If several payloads name the same package, the last one processed sets
                    // the flag.
                    bool downloadUrl = GetAttribute(payload, "DownloadUrl") != null;

                    // A payload whose package was skipped or missing is ignored.
                    Package package = Packages.Find(x => x.Id == id);
                    if (package != null)
                    {
                        package.IsDownloadable = downloadUrl;
                    }
                }
            }
        }

        static string GetAttribute(XPathNavigator node, string attributeName)
        {
            XPathNavigator attribute = node.SelectSingleNode("@" + attributeName);
            return (null == attribute) ? null : attribute.Value;
        }

        /// <summary>
        /// The match is exact and case-sensitive: "yes" gives true, while "Yes", "no" or a missing
        /// attribute give false.
        /// </summary>
        static bool GetYesNoAttribute(XPathNavigator node, string attributeName)
        {
            var value = GetAttribute(node, attributeName);

            if (null == value)
            {
                return false;
            }

            return value == "yes";
        }


    }
}
