using System;
using System.Collections.Generic;
using System.IO;
using System.Xml;
using SolreTra.GarvevexIII.Constants;
using System.Globalization;
using System.Threading;

namespace SolreTra.GarvevexIII.MoiConversions
{
    public static class MoiConversion
    {
        /// <summary>
        /// Shared by every conversion entry point. It is a public mutable field, so replacing it
        /// changes the culture all later conversions run under.
        /// </summary>
        public static CultureInfo Culture = new CultureInfo ("en-US");

        /// <summary>
        /// Convert a MOI file to a XML file.
        /// </summary>
        /// <param name="moiStream">A stream to the input MOI file.</param>
        /// <param name="xmlFileStream">A stream to the output xml file</param>
        /// <param name="classCacheFileStream">A stream to the classfile-1.xml file containing the list of classes.</param>
        /// <param name="errorObjRef">Returns the object reference of the object that caused the failure, if any failure occurred.</param>
        /// <param name="errorAttrNum">Returns the offset of the attribute that was being processed when a failure occurred, if any failure occurred.</param>
        /// <param name="outDoc">Only used by the ISB.  There is extra data in MOI that needs to get included in the XML.  Adding the arbitrary data elements
        ///                         to the output XML document will not allow them to get written out to the XML file.  It has to modify this outDoc in order
        ///                         for the logic to write out the node to the outDoc must be located in MoitoXml.ConvertToXml().  It gets passed in to here
        ///                         and then on to MoitoXml.ConvertToXml().
        ///                         Using the outDoc here with the MOI data in it will allow the ArbitraryData nodes and Size attribute to get written out.
        /// </param>
        /// <returns>The status of the conversion.</returns>
        public static Status MoiToXml(Stream moiStream, Stream xmlFileStream, Stream classCacheFileStream,
            out string errorObjRef, out ushort errorAttrNum, XmlDocument outDoc)
        {
            // Sets the culture on the calling thread and leaves it set after returning, so number
            // and date text in the XML is formatted the same on every machine.
            Thread.CurrentThread.CurrentCulture = Culture;

            MoitoXml fc = new MoitoXml();
            return fc.ConvertToXml(moiStream, xmlFileStream, classCacheFileStream, out errorObjRef, out errorAttrNum, outDoc);
        }

        /// <summary>
        /// Same conversion as MoiToXml, but in recovery mode. Attribute problems are gathered into
        /// warnings instead of ending the run, and warnings is assigned after the conversion
        /// returns.
        /// </summary>
        public static Status MoiToXmlRecovery(Stream moiStream, Stream xmlFileStream, Stream classCacheFileStream,
            out List<AttributeWarning> warnings, out string errorObjRef, out ushort errorAttrNum, XmlDocument outDoc)
        {
            Thread.CurrentThread.CurrentCulture = Culture;

            MoitoXml fc = new MoitoXml();
            fc.RecoveryMode = true;
            Status ret = fc.ConvertToXml (moiStream, xmlFileStream, classCacheFileStream, out errorObjRef, out errorAttrNum, outDoc);
            warnings = fc.Warnings;

            return ret;
        }

        //Same as MoiToXml above but taking a MOI and XML file as well as a filepath to the class file to determine class types.  This is used for unit testing, should not be used in the ISB.
        public static Status MoiToXml(string filePathMoi, string filePathXml, string classFileXml, out string errorObjRef, out ushort errorAttrNum, XmlDocument outDoc)
        {
            // FileShare.ReadWrite lets the MOI file be read even while another process still has
            // it open for writing.
            using (FileStream moiFS = new FileStream (filePathMoi, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)) {

                // FileMode.Create truncates an existing XML file at this path before conversion
                // starts, so a failed run still leaves the earlier file overwritten.
                using (FileStream xmlFS = new FileStream (filePathXml, FileMode.Create, FileAccess.Write)) {

                    using (FileStream classFS = new FileStream (classFileXml, FileMode.Open, FileAccess.Read)) {
                        return MoiToXml (moiFS, xmlFS, classFS, out errorObjRef, out errorAttrNum, outDoc);
                    }
                }
            }
        }

        // XmlToMoi
        // Convert an xml data stream or data file to a Moi data stream or data file.
        // Converts the entire xml file to obtain the final total size of the MOI stream. Once the 
        // size is known, it is written to the MOI file.
        //
        public static Status XmlToMoi(Stream xmlFileStream, Stream moiFileStream, MoiConversionType type, out string errorObj, out ushort errorAttr)
        {
            Thread.CurrentThread.CurrentCulture = Culture;

            XmltoMoi pc = new XmltoMoi ();
            // A null resolver stops the loader from fetching external DTDs or entities named in
            // the input XML.
            pc.doc.XmlResolver = null;
            pc.doc.Load (xmlFileStream);

            // The whole document is converted before the total size is known and written to the
            // MOI stream.
            return pc.ConvertFile (moiFileStream, type, out errorObj, out errorAttr);
        }

        //Same as above but taking a XML and MOI file.  Used only for testing purposes.  Should not be used in ISB.
        public static Status XmlToMoi(string filePathXml, string filePathMoi, MoiConversionType type, out string errorObj, out ushort errorAttr)
        {
            using (FileStream xmlFS = new FileStream (filePathXml, FileMode.Open, FileAccess.Read)) {
                using (FileStream moiFS = new FileStream (filePathMoi, FileMode.Create, FileAccess.Write)) {
                    return XmlToMoi (xmlFS, moiFS, type, out errorObj, out errorAttr);
                }
            }
        }

        //Same as accepting the stream version (see above) but accepts an XmlDocument instead of a stream to the XML data.
        public static Status XmlToMoi(XmlDocument xmlDoc, Stream moiFileStream, MoiConversionType type, out string errorObj, out ushort errorAttr)
        {
            Thread.CurrentThread.CurrentCulture = Culture;

            XmltoMoi pc = new XmltoMoi();
            pc.doc.XmlResolver = null;
            // Reloads from OuterXml into a fresh document so the conversion works on a copy and
            // the caller's xmlDoc is not modified.
            pc.doc.LoadXml (xmlDoc.OuterXml);
            
            return pc.ConvertFile (moiFileStream, type, out errorObj, out errorAttr);
        }

        //Same as accepting the OuterXml version (see above) but accepts a filepath to save the MOI file.
        public static Status XmlToMoi(XmlDocument xmlDoc, string moiFilePath, MoiConversionType type, out string errorObj, out ushort errorAttr)
        {
            using (FileStream moiFS = new FileStream (moiFilePath, FileMode.Create, FileAccess.Write)) {
                return XmlToMoi (xmlDoc, moiFS, type, out errorObj, out errorAttr);
            }
        }

        // PssToXml
        // Convert a specified directory that contains the MSE Persistent object files in one single XML File with defaut attributes that correspond 
        // to "Offline" object instantiation. PSS files are usuallay extracted from MSE controllers. Can also be utilized to perform a batch conversion
        // of extracted PSS files.
        //
        // out: Result Code
        //
        public static Status PssToXml(string pssDir, string classFile, ushort version)
        {
            // The class file is opened read-only and stays open for the whole directory
            // conversion, then is closed when the call returns.
            using (FileStream classfs = new FileStream (classFile, FileMode.Open, FileAccess.Read)) {
                return PssToXml (pssDir, classfs, version);
            }
        }

        // PssToXml
        // Convert a specified directory that contains the MSE Persistent object files in one single XML File with defaut attributes that correspond 
        // to "Offline" object instantiation. PSS files are usuallay extracted from MSE controllers.
        //
        // out: Result Code
        public static Status PssToXml(string pssDir, Stream classFileStream, ushort version)
        {
            // Unlike the other overloads, this one sets the culture only on the stream overload,
            // so the path overload reaches it through this call.
            Thread.CurrentThread.CurrentCulture = Culture;
            return new PSStoXML ().PssToXml (pssDir, classFileStream, version);
        }
    }
}
