using System;
using System.Collections.Generic;
using System.Linq;
using SolreTra.Tools.Garvevex.DataTypes;
using SolreTra.Tools.Garvevex.DeviceMessaging.Requests;
using SolreTra.Tools.Switchboard;
using Microsoft.Extensions.Logging;

namespace SolreTra.Tools.Garvevex.DeviceMessaging.Requests
{
    /// <summary>
    /// The class that represents a command to be send to a target via the wire
    /// </summary>
    public class SendCommand : Request<IList<IDataTypeValue>>
    {
        /// <summary>
        /// <b>Read-only.</b> Gets the reference to the object to send the command to.
        /// </summary>
        /// <remarks>
        /// If the reference is a <see cref="RemoteFieldObjectReference">RemoteFieldObjectReference</see>, the command will be sent <b>to</b> the
        /// remote device (i.e., via PassThru)
        /// <para>If the reference is just a <see cref="GarvevexObjectReference">GarvevexObjectReference</see>, the command will be sent <b>from</b> that
        /// object.</para>
        /// </remarks>
        public GarvevexReference Reference { get; }

        /// <summary>
        /// <b>Read-only.</b> Gets the command we should invoke.
        /// </summary>
        /// <remarks>
        /// The comand set varies different controllers.
        /// </remarks>
        public uint Command { get; }

        /// <summary>
        /// <b>Read-only.</b> Gets a value indicating whether this is a user command.
        /// </summary>
        public bool IsUserCommand { get; }

        /// <summary>
        /// <b>Read-only.</b> Gets the optional priority argument that will be included with <see cref="SendCommand.Command"/>, or <c>null</c>
        /// for no priority.
        /// </summary>
        public uint? Priority { get; }

        /// <summary>
        /// Gets or sets the optional data types that will be included in the parameters of the internal command.
        /// </summary>
        public IReadOnlyList<IDataTypeValue> Parameters { get; private set; }

        /// <summary>
        /// Gets or sets the logging severity that we should log this request at.
        /// <para>
        /// <b>Default:</b> <see cref="Microsoft.Extensions.Logging.LogLevel.Information"/>
        /// </para>
        /// </summary>
        /// <exception cref="ArgumentOutOfRangeException">Value is <see cref="Microsoft.Extensions.Logging.LogLevel.None"/></exception>
        public LogLevel RequestLogLevel
        {
            get { return _RequestLogLevel; }
            set
            {
                // LogLevel.None is refused because it can't be used as a level to log at.
                if (value == LogLevel.None)
                {
                    throw new ArgumentOutOfRangeException($"Value for {nameof(RequestLogLevel)} was {nameof(LogLevel)}.{nameof(LogLevel.None)} which is not a valid level for logging.");
                }
                _RequestLogLevel = value;
            }
        }
        /// <summary>
        /// The default is Information until changed.
        /// </summary>
        private LogLevel _RequestLogLevel = LogLevel.Information;

        /// <summary>
        /// Gets or sets the logging severity that we should log the response at, if and only if the controller returns
        /// and sends a response.
        /// <para>
        /// <b>Default:</b> <see cref="Microsoft.Extensions.Logging.LogLevel.Information"/>
        /// </para>
        /// </summary>
        /// <exception cref="ArgumentOutOfRangeException">Value is <see cref="Microsoft.Extensions.Logging.LogLevel.None"/></exception>
        public LogLevel ResponseLogLevel
        {
            get { return _ResponseLogLevel; }
            set
            {
                // LogLevel.None is refused here too, for the same reason as RequestLogLevel.
                if (value == LogLevel.None)
                {
                    throw new ArgumentOutOfRangeException($"Value for {nameof(ResponseLogLevel)} was {nameof(LogLevel)}.{nameof(LogLevel.None)} which is not a valid level for logging.");
                }
                _ResponseLogLevel = value;
            }
        }
        private LogLevel _ResponseLogLevel = LogLevel.Information;

        /// <summary>
        /// Gets or sets the error handler that we use. If the mesage has possibility of not being executed due to
        /// receiving an error response.
        /// </summary>
        public Action<uint, SendCommand> ErrorHandler { get; set; } = DefaultErrorHandler;

        /// <summary>
        /// Creates a new <see cref="SendCommand"/> for a user command.
        /// </summary>
        /// <param name="reference">The reference to the target object.</param>
        /// <param name="command">The command to invoke.</param>
        /// <param name="parameters">Parameters to pass to the command</param>
        /// <exception cref="ArgumentNullException">
        /// <para><paramref name="reference"/></para>
        /// -or-
        /// <para><paramref name="parameters"/></para> 
        /// was <see langword="null"/>
        /// </exception>
        public static SendCommand UserCommand(GarvevexReference reference, uint command, params IDataTypeValue[] parameters)
            => new SendCommand(reference, command, true, null, parameters);

        /// <summary>
        /// Creates a new <see cref="SendCommand"/> for a user command.
        /// </summary>
        /// <param name="reference">The reference to the target object.</param>
        /// <param name="command">The command to invoke.</param>
        /// <param name="parameters">Parameters to pass to the command</param>
        /// <exception cref="ArgumentNullException">
        /// <para><paramref name="reference"/></para>
        /// -or-
        /// <para><paramref name="parameters"/></para> 
        /// was <see langword="null"/>
        /// </exception>
        public static SendCommand UserCommand(GarvevexReference reference, uint command, IEnumerable<IDataTypeValue> parameters)
            => new SendCommand(reference, command, true, null, parameters.ToArray());

        /// <summary>
        /// Creates a new <see cref="SendCommand"/> for a user command.
        /// </summary>
        /// <param name="reference">The reference to the target object.</param>
        /// <param name="command">The command to invoke.</param>
        /// <param name="priority">The priority to pass to :.<paramref name="command"/>.</param>
        /// <param name="parameters">Parameters to pass to the command</param>
        /// <exception cref="ArgumentNullException">
        /// <para><paramref name="reference"/></para>
        /// -or-
        /// <para><paramref name="parameters"/></para> 
        /// was <see langword="null"/>
        /// </exception>
        public static SendCommand PrioritizedUserCommand(GarvevexReference reference, uint command, uint priority, params IDataTypeValue[] parameters)
            => new SendCommand(reference, command, true, priority, parameters.ToArray());

        /// <summary>
        /// Creates a new <see cref="SendCommand"/> for a user command.
        /// </summary>
        /// <param name="reference">The reference to the target object.</param>
        /// <param name="command">The command to invoke.</param>
        /// <param name="priority">The priority to pass to :.<paramref name="command"/>.</param>
        /// <param name="parameters">Parameters to pass to the command</param>
        /// <exception cref="ArgumentNullException">
        /// <para><paramref name="reference"/></para>
        /// -or-
        /// <para><paramref name="parameters"/></para> 
        /// was <see langword="null"/>
        /// </exception>
        public static SendCommand PrioritizedUserCommand(GarvevexReference reference, uint command, uint priority, IEnumerable<IDataTypeValue> parameters)
            => new SendCommand(reference, command, true, priority, parameters.ToArray());

        /// <summary>
        /// Creates a new <see cref="SendCommand"/> for an internal command.
        /// </summary>
        /// <param name="reference">The reference to the target object.</param>
        /// <param name="command">The command to invoke.</param>
        /// <param name="parameters">Parameters to pass to the command</param>
        /// <exception cref="ArgumentNullException">
        /// <para><paramref name="reference"/></para>
        /// -or-
        /// <para><paramref name="parameters"/></para> 
        /// was <see langword="null"/>
        /// </exception>
        public static SendCommand InternalCommand(GarvevexReference reference, uint command, params IDataTypeValue[] parameters)
            => new SendCommand(reference, command, false, null, parameters);

        /// <summary>
        /// Creates a new <see cref="SendCommand"/> for an internal command.
        /// </summary>
        /// <param name="reference">The reference to the target object.</param>
        /// <param name="command">The command to invoke.</param>
        /// <param name="parameters">Parameters to pass to the command</param>
        /// <exception cref="ArgumentNullException">
        /// <para><paramref name="reference"/></para>
        /// -or-
        /// <para><paramref name="parameters"/></para> 
        /// was <see langword="null"/>
        /// </exception>
        public static SendCommand InternalCommand(GarvevexReference reference, uint command, IEnumerable<IDataTypeValue> parameters)
            => new SendCommand(reference, command, false, null, parameters.ToArray());

        /// <summary>
        /// Creates a new instance of <see cref="SendCommand" />.
        /// </summary>
        /// <param name="reference">The reference to the target object.</param>
        /// <param name="command">The command to invoke.</param>
        /// <param name="isUserCommand">if set to <c>true</c> then the command is a user command.</param>
        /// <param name="priority">The priority to pass.</param>
        /// <param name="parameters">Parameters to pass to the command</param>
        /// <exception cref="ArgumentNullException">
        /// <para><paramref name="reference"/></para>
        /// -or-
        /// <para><paramref name="parameters"/></para> 
        /// was <see langword="null"/>
        /// </exception>
        protected internal SendCommand(GarvevexReference reference, uint command, bool isUserCommand, uint? priority, IReadOnlyList<IDataTypeValue> parameters)
        {
            // Reference is required. Whether it is a RemoteFieldObjectReference decides whether
            // the command is sent to the remote device or from the object.
            Reference = reference ?? throw new ArgumentNullException(nameof(reference));
            Command = command;
            IsUserCommand = isUserCommand;
            Priority = priority;
            // A null Parameters list is refused. An empty one is allowed and means no parameters.
            Parameters = parameters ?? throw new ArgumentNullException(nameof(parameters));
        }

        /// <summary>
        /// Default error handler for the methods
        /// <para>
        /// See also: <see cref="IgnoreErrorHandler(uint, SendCommand)"/>
        /// </para>
        /// </summary>
        /// <param name="errorCode">The error code</param>
        /// <param name="command">The command being executed</param>
        /// <exception cref="DeviceUnavailableException">Thrown when error code maps to what Garvevex documentation says means a device is temporarily busy.</exception>
        /// <exception cref="CommandFailedException">Thrown when <paramref name="errorCode"/> maps to what Garvevex documentation says is an error</exception>
        public static void DefaultErrorHandler(uint errorCode, SendCommand command)
        {
            // 431, 432 and 34616 become DeviceUnavailableException, which marks the device as
            // temporarily busy. Every other code becomes CommandFailedException, so this handler
            // never returns normally.
            switch (errorCode)
            {
                case DeviceUnavailableException.ObjectNotBoundStatus:
                case DeviceUnavailableException.DeviceOfflineStatus:
                case DeviceUnavailableException.AbortOtherStatus:
                    throw new DeviceUnavailableException(errorCode, command);
                default:
                    throw new CommandFailedException(errorCode, command);
            }
        }

        /// <summary>
        /// Will ignore the fault.
        /// <para>
        /// See also: <see cref="DefaultErrorHandler(uint, SendCommand)"/>
        /// </para>
        /// </summary>
        /// <param name="errorCode">The error code</param>
        /// <param name="command">The command being executed</param>
        public static void IgnoreErrorHandler(uint errorCode, SendCommand command)
        {
            // This returns without throwing, so whatever handles the response carries on after any
            // error code.
            return;
        }
    }
}
