/*
 * Declares an asynchronous contract, in the Begin/End pattern, for browsing navigation views,
 * reading and writing files and properties, sending commands and checking whether a BACnet device
 * can be added. Each operation is split in two. A Begin method takes the inputs, a callback and
 * caller state, and returns an IAsyncResult. The matching End method takes that IAsyncResult and
 * yields the typed result. The contract extends IDisposable, so whoever holds an instance disposes
 * of it.
 */
using Constants = SolreTra.GarvevexIII.Constants;
using System;

namespace SolreTra.GarvevexIII.WebServices.Interfaces
{
    public interface IAsyncMonitoringAndCommanding : IDisposable
    {
        /// <summary>
        /// Both view-list overloads finish through EndGetNavViewList; the shorter one passes
        /// neither depth nor the returnDefault flag.
        /// </summary>
        IAsyncResult BeginGetNavViewList(AsyncCallback userCallback, object userState);
        IAsyncResult BeginGetNavViewList(int depth, bool returnDefault, AsyncCallback userCallback, object userState);
        System.Collections.Generic.IList<NavigationView> EndGetNavViewList(IAsyncResult userContext);
        /// <summary>
        /// The four BeginGetNavView overloads differ in how much they specify: view type, view id,
        /// recursion depth, extensions, class and class version. Two of them take a nullable class
        /// id, while the last one requires a class id.
        /// </summary>
        IAsyncResult BeginGetNavView(string reference, int recursiveDepth, AsyncCallback userCallback, object userState);
        IAsyncResult BeginGetNavView(string reference, ushort viewId, int recursiveDepth, bool includeExtensions, System.Nullable<Constants.ClassId> classId, string classVersion, AsyncCallback userCallback, object userState);
        IAsyncResult BeginGetNavView(string reference, NavigationViewType viewType, ushort viewId, int recursiveDepth, bool includeExtensions, System.Nullable<Constants.ClassId> classId, string classVersion, AsyncCallback userCallback, object userState);
        IAsyncResult BeginGetNavView(string reference, Constants.ClassId classId, AsyncCallback userCallback, object userState);
        SolreTra.GarvevexIII.CoreXmlDatatypes.node EndGetNavView(IAsyncResult userContext);
        /// <summary>
        /// ReadFile takes its property as a ClassAttr value, whereas WriteFile and ReadFileXml take
        /// it as a raw ushort.
        /// </summary>
        IAsyncResult BeginReadFile(string reference, Constants.ClassAttr property, AsyncCallback userCallback, object userState);
        string EndReadFile(IAsyncResult userContext);
        IAsyncResult BeginWriteFile(string reference, ushort property, string fileContent, AsyncCallback userCallback, object userState);
        ushort EndWriteFile(IAsyncResult userContext);
        /// <summary>
        /// Write and command requests go in as XML nodes with a user name, while property reads use
        /// a typed ReadPropertyInput.
        /// </summary>
        IAsyncResult BeginWritePropertyMultiple(string reference, System.Xml.XmlNode writeRequest, string userName, AsyncCallback userCallback, object userState);
        WritePropertyMultipleResult EndWritePropertyMultiple(IAsyncResult userContext);
        IAsyncResult BeginReadPropertyMultiple(string reference, ReadPropertyInput readRequest, AsyncCallback userCallback, object userState);
        ReadPropertyMultipleResult EndReadPropertyMultiple(IAsyncResult userContext);
        IAsyncResult BeginSendCommand(string reference, System.Xml.XmlNode commandRequest, string userName, AsyncCallback userCallback, object userState);
        System.Xml.XmlNode EndSendCommand(IAsyncResult userContext);
        IAsyncResult BeginReadFileXml(string reference, ushort property, AsyncCallback userCallback, object userState);
        System.Xml.XmlNode EndReadFileXml(IAsyncResult userContext);
        IAsyncResult BeginCanAddBACnetDevice(string reference, AsyncCallback userCallback, object userState);
        bool EndCanAddBACnetDevice(IAsyncResult userContext);
    }
}
