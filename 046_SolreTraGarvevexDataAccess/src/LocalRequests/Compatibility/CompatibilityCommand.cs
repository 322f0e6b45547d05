namespace SolreTra.Garvevex.DataAccess.LocalRequests.Compatibility
{
    using System;
    using SolreTra.Garvevex.DataAccess.DataTypes;

    /// <summary>
    /// The DataTypes.Command class was developed internally as a means for storing parameters needed by the requesting features
    /// of the product and was never intended to be a Class exposed capable of being dropped into the middle of a system.
    /// Since it was expected to receive a special parameter formatting, it avoided implementing many popular marshall/serialize
    /// interfaces because of the expectation that as an internal class, it was simplest to implement the required serialization
    /// manually. During the development of the second pass by the Service Tool team, they chose to use that class
    /// in a way for which it was not originally intended, that of transferring data between two disparate systems.
    /// The need for interchanging generic commands with various parameters meant that some method of marshalling the
    /// class was required, and as such, the class was filled with serializable attributes and other features and eventually
    /// morphed into the standard for inter-system communication of commands. However, the unpredictable nature of each
    /// command meant that reverse engineering the inner workings of this class would have been a daunting task. Therefore
    /// a decision was made to maintain a complimentary <see cref="CompatibilityCommand"/> as a mirror image to <see cref="Command"/> ,
    /// but with open access parameters and functionality to allow for its use autside of FC access while retaining
    /// all of the commonality with <see cref="Command"/> for inter-system communication.
    /// The CompatibilityCommand is defined as a static copy of the properties of the DataTypes.Command class, with its features
    /// expanded to allow the steps and sub-steps defined in the 13 commands that remain in use by ST to be properly 
    /// transferred to <see cref="ConfigurationServicesAccessAgent"/> where they execute according to the defined procedures.
    /// This currently means about 20 parameters that were originally internal to the EHS_OPERATION_PARAMETERS translator
    /// functionality in ServiceTool. These parameters are plugged in at fixed locations when the ServiceTool calls
    /// in for data. This class defines the resolution of those locations from a Look-Up-Table.
    /// </summary>
    internal class CompatibilityCommand
    {
        /// <summary>
        /// The index of the MAC Address parameter in the ConfigurationCommand, which is mandatory on all ConfigurationCommands.
        /// </summary>
        private const int MacAddressParameterId = 1;

        /// <summary>
        /// The index of the Application File Path parameter in the ConfigurationCommand.
        /// </summary>
        private const int ApplicationFilePathParameterId = 2;

        /// <summary>
        /// The index of the Parameter File Path parameter in the ConfigurationCommand.
        /// </summary>
        private const int ParameterFilePathParameterId = 3;

        /// <summary>
        /// The index of the Main Code Version parameter in the ConfigurationCommand.
        /// </summary>
        private const int MainCodeVersionParameterId = 4;

        /// <summary>
        /// Initializes a new instance of the <see cref="CompatibilityCommand"/> class.
        /// </summary>
        /// <param name="command">The DataTypes.Command that this CompatibilityCommand is based on.</param>
        internal CompatibilityCommand(Command command)
        {
            // Parameters is dereferenced with no null check, so a null array throws
            // NullReferenceException here rather than ArgumentException.
            if (command.Parameters.Length == 0)
            {
                throw new ArgumentException("command must have at least a MAC Address parameter");
            }

            CommandParameter macAddressParameter = null;
            // Only parameters that carry an id number are matched. For each id the first parameter
            // with the right value type wins, and later duplicates or wrongly typed values are
            // ignored.
            foreach (CommandParameter parameter in command.Parameters)
            {
                if (!parameter.HasIdNumber)
                {
                    continue;
                }

                switch (parameter.IdNumber)
                {
                    case MacAddressParameterId:
                        // Inside a switch in a foreach, continue skips to the next parameter, so a
                        // duplicate or non-ushort MAC never replaces the first valid one.
                        if (macAddressParameter != null || !(parameter.Value is ushort))
                        {
                            continue;
                        }

                        macAddressParameter = parameter;
                        break;
                    case ApplicationFilePathParameterId:
                        // Because the check is for null, an empty string still claims this slot,
                        // and any later path is ignored.
                        if (ApplicationFilePath != null || !(parameter.Value is string))
                        {
                            continue;
                        }

                        ApplicationFilePath = (string)parameter.Value;
                        break;
                    case ParameterFilePathParameterId:
                        if (ParameterFilePath != null || !(parameter.Value is string))
                        {
                            continue;
                        }

                        ParameterFilePath = (string)parameter.Value;
                        break;
                    case MainCodeVersionParameterId:
                        if (MainCodeVersion != null || !(parameter.Value is string))
                        {
                            continue;
                        }

                        string extVersion = (string)parameter.Value;
                        // A malformed version string is handled however ExtendedVersion.Parse
                        // handles it. Once MainCodeVersion is set, later version parameters are
                        // skipped.
                        MainCodeVersion = ExtendedVersion.Parse(extVersion);
                        break;
                }
            }

            // This is separate from the length check above, because parameters may exist while
            // none of them is a valid ushort MAC with id 1.
            if (macAddressParameter == null)
            {
                throw new ArgumentException("command must have at least a MAC Address parameter");
            }

            MacAddress = (ushort)macAddressParameter.Value;
        }

        /// <summary>
        /// Gets or sets the MAC Address of the device that the command is ultimately intended for.
        /// </summary>
        internal ushort MacAddress
        {
            get;
            set;
        }

        /// <summary>
        /// Gets a value indicating whether an Application File Path is assigned to this Command.
        /// </summary>
        internal bool HasApplicationFilePath
        {
            get
            {
                return !string.IsNullOrEmpty(ApplicationFilePath);
            }
        }

        /// <summary>
        /// Gets or sets the Application File Path associated with the Configuration Command.
        /// </summary>
        internal string ApplicationFilePath
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the Parameter File Path associated with the Configuration Command.
        /// </summary>
        internal string ParameterFilePath
        {
            get;
            set;
        }

        /// <summary>
        /// Gets a value indicating whether a Main Code Version is assigned to this Command.
        /// </summary>
        internal bool HasMainCodeVersion
        {
            get
            {
                return this.MainCodeVersion != null;
            }
        }

        /// <summary>
        /// Gets or sets the Main Code Version of the device discovered by the Scan for Devices request.
        /// </summary>
        internal ExtendedVersion MainCodeVersion
        {
            get;
            set;
        }
    }
}
