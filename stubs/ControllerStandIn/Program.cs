// Stand-in for a supervisor/controller web server: starts the SOAP server of this folder on
// 127.0.0.1 over HTTPS and/or HTTP with the device table read from an XML file.
//   mono ControllerStandIn.exe --https 8443 --http 8080 --table devices.xml --certificate stand-in.pfx
using System;
using System.IO;
using System.Threading;
using System.Xml.Linq;

namespace ControllerStandIn
{
    static class Program
    {
        static int Main(string[] args)
        {
            string Option(string name, string fallback)
            {
                var i = Array.IndexOf(args, name);
                return i >= 0 && i + 1 < args.Length ? args[i + 1] : fallback;
            }
            var folder = AppDomain.CurrentDomain.BaseDirectory;
            var table = DeviceTable.Load(XElement.Load(Option("--table", Path.Combine(folder, "devices.xml"))));
            var https = int.Parse(Option("--https", "443"));
            var http = int.Parse(Option("--http", "80"));
            if (https > 0)
            {
                var server = new ControllerServer(table, https, StandInCertificate.LoadOrCreate(Option("--certificate", Path.Combine(folder, "stand-in.pfx"))));
                Console.WriteLine($"Listening on https://127.0.0.1:{server.Port}/GarvevexIII/WS/");
            }
            if (http > 0)
            {
                var server = new ControllerServer(table, http);
                Console.WriteLine($"Listening on http://127.0.0.1:{server.Port}/GarvevexIII/WS/");
            }
            Thread.Sleep(Timeout.Infinite);
            return 0;
        }
    }
}
