/*
 * Declares native startup and shutdown calls that return integers, and three calls that each take
 * an input XML string and return a string; implementations are disposable.
 */
using System;

// ReSharper disable InconsistentNaming

namespace SolreTra.Tools.Garvevex.DeviceMessaging.Mce
{
    public interface IMceNativeMethods : IDisposable
    {
        int MceShutdown();

        int MceStartup(ushort productType);

        string SendCommand(string reference, string inputXml);

        string WriteAttributes(string inputXml);

        string ReadAttributes(string inputXml);
    }
}
