using System;
using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Diagnostics;
using System.Xml.Serialization;

namespace SolreTra.GarvevexIII.Security.Radius
{
    [Serializable]
    [GeneratedCode("wsdl", "2.0.50727.3038")]
    [DesignerCategory("code")]
    [DebuggerStepThrough]
    [XmlType(Namespace = "http://solretra.com/GarvevexIII/WebServices/Radius/")]
    public class RadiusConfiguration
    {
        private bool enabledField;

        private string serverField;

        private int serverPortField;

        private int clientPortField;

        private string sharedSecretField;

        private string nasIdentifierField;

        private string authenticationMechanismField;

        public bool Enabled
        {
            get
            {
                return enabledField;
            }
            set
            {
                enabledField = value;
            }
        }

        public string Server
        {
            get
            {
                return serverField;
            }
            set
            {
                serverField = value;
            }
        }

        public int ServerPort
        {
            get
            {
                return serverPortField;
            }
            set
            {
                serverPortField = value;
            }
        }

        public int ClientPort
        {
            get
            {
                return clientPortField;
            }
            set
            {
                clientPortField = value;
            }
        }

        public string SharedSecret
        {
            get
            {
                return sharedSecretField;
            }
            set
            {
                sharedSecretField = value;
            }
        }

        public string NASIdentifier
        {
            get
            {
                return nasIdentifierField;
            }
            set
            {
                nasIdentifierField = value;
            }
        }

        public string AuthenticationMechanism
        {
            get
            {
                return authenticationMechanismField;
            }
            set
            {
                authenticationMechanismField = value;
            }
        }
    }

}
