/*
 * Read-only contract for an I/O port: its type, name, data type, device type, preferred modules
 * and signals. Property and Number are nullable, so a port may have neither.
 */
using System;
using System.Collections.Generic;
using SolreTra.Tools.Garvevex.Constants;

namespace SolreTra.Tools.Garvevex.Applications.Controllers {
    public interface IIOPortModel {
        AttributeSet? Property { get; }
        PortDataTypeSet DataType { get; }
        String DeviceType { get; }
        String Name { get; }
        Int32? Number { get; }
        IEnumerable<String> PreferredModules { get; }
        IEnumerable<SignalSet> Signals { get; }
        IOPortTypeSet Type { get; }
    }
}
