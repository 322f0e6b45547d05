namespace JALBERIO.Setup.DynamiteBA.CustomFeatures
{
    using JALBERIO.Setup.Stick;
    using System;
    using System.IO;
    using System.Xml.XPath;

    /// <summary>
    /// This class gets variables from XML in the bootstrapper application data and, if defined, stores them in the
    /// engine variables for use by the engine and MSIs.
    /// </summary>
    public class SetVariableProcessor : IDisposable
    {
        /// <summary>
        /// The WiX BootstrapperCore Engine 
        /// </summary>
        private readonly IEngine engine;
        /// <summary>
        /// The logger
        /// </summary>
        private readonly ILog log;
        /// <summary>
        /// The XML stream to process
        /// </summary>
        private readonly Stream stream;

        /// <summary>
        /// Initializes a new instance of the <see cref="SetVariableProcessor"/> class.
        /// </summary>
        /// <param name="engine">The engine object.</param>
        /// <param name="log">The log object.</param>
        public SetVariableProcessor(IEngine engine, ILog log)
            : this(engine, log, new FileInfo(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BootstrapperApplicationData.xml")).OpenRead())
        {
        }

        /// <summary>
        /// This constructor is available for unit testing purposes where you can pass in a prepared BootstrapperApplicationData.xml file as a stream.
        /// </summary>
        /// <param name="engine">The engine.</param>
        /// <param name="log">The log.</param>
        /// <param name="stream">The XML stream.</param>
        public SetVariableProcessor(IEngine engine, ILog log, Stream stream)
        {
            this.engine = engine;
            this.log = log;
            this.stream = stream;
        }

        /// <summary>
        /// Processes the BootstrapperApplicationData.xml file and sets the engine variables for each /BootstrapperApplicationData/SetVariables
        /// element based on evaluation of their 'Condition' attribute.
        /// </summary>
        public void Process()
        {
            // DTDs are ignored and no resolver is set, so the data file cannot pull in external
            // entities or other documents.
            XPathDocument d = new XPathDocument(System.Xml.XmlReader.Create(stream, new System.Xml.XmlReaderSettings { DtdProcessing = System.Xml.DtdProcessing.Ignore, XmlResolver = null }));
            XPathNavigator n = d.CreateNavigator();
            System.Xml.XmlNamespaceManager namespaceManager = new System.Xml.XmlNamespaceManager(n.NameTable);
            // Elements must be in this namespace; SetVariable elements without it are not matched
            // by the query below.
            namespaceManager.AddNamespace("p", "http://schemas.microsoft.com/wix/2010/BootstrapperApplicationData");

            foreach (XPathNavigator node in n.Select("/p:BootstrapperApplicationData/p:SetVariable", namespaceManager))
            {
                // A missing attribute yields null rather than throwing, so an element without
                // Variable, Value or Condition is still passed on to the engine calls below.
                string varName = node.SelectSingleNode("@Variable")?.Value;
                string value = node.SelectSingleNode("@Value")?.Value;
                string condition = node.SelectSingleNode("@Condition")?.Value;

                if (engine.EvaluateCondition(condition))
                {
                    // Only variables the engine already knows are overridden; an unknown name is
                    // logged and skipped, never created.
                    if (engine.StringVariables.Contains(varName))
                    {
                        string previous = engine.StringVariables[varName];
                        engine.StringVariables[varName] = value;
                        this.log.LogMessage("Overriding engine variable '" + varName + "' with '" + value + "' from '" + previous + "'");
                    }
                    else if (engine.NumericVariables.Contains(varName))
                    {
                        string previous = engine.StringVariables[varName];
                        // The value is parsed as a 64-bit long, matching the variable, so text
                        // such as "abc" throws here.
                        engine.NumericVariables[varName] = long.Parse(value);
                        this.log.LogMessage("Overriding engine variable '" + varName + "' with '" + value + "' from '" + previous + "'");
                    }
                    else
                    {
                        this.log.LogMessage("Could not find matching variable to override '" + varName + "'");
                    }
                }
                else
                {
                    this.log.LogMessage("Variable override for '" + varName + "' evaluated to false : condition '" + condition + "'");
                }
            }
        }

        /// <summary>
        /// Closes and disposes the underlying stream.
        /// </summary>
        public void Dispose()
        {
            // Closing the stream ends this object's use; Process reads the stream from its current
            // position, so it relies on being given a fresh stream.
            this.stream.Close();
        }
    }
}
