/*
 * Turns exceptions that escape service operations into SOAP faults that carry an
 * UnexpectedTechnicalExceptionFault with a numeric message code. GlobalErrorBehaviorAttribute can
 * create it through its public empty constructor and add it to every channel dispatcher.
 * ProvideFault chooses one of three outcomes: a sender-code FaultException becomes an
 * APP_NOT_COMPATIBLE fault, any other FaultException with a non-empty code name passes through
 * unchanged, and everything else becomes an UNKNOWN_EXCEPTION fault.
 */
using System;
using System.ServiceModel.Dispatcher;
using System.ServiceModel;
using System.ServiceModel.Channels;
using Evvedor.Common.Logging;
using Evvedor.Common.Dto.Common.FaultContracts;
using Evvedor.Common.Exceptions;
using Evvedor.Common.Logging.Impl;

namespace Evvedor.Service.LicenseService.Common
{
    /// <summary>
    /// Handle all TechnicalError exceptions thrown by service
    /// </summary>
    public class GlobalErrorHandler : IErrorHandler
    {
        /// <summary>
        /// Logger instance
        /// </summary>
        public ILogger LogWriter { get; set; }

        /// <summary>
        /// Handle Error, always reports the error as handled.
        /// </summary>
        /// <param name="error"></param>
        /// <returns></returns>
        public bool HandleError(Exception error)
        {
            // Returning true tells WCF this error needs no further handling, so the session and
            // instance context need not be aborted.
            return true;
        }

        /// <summary>
        /// This method is used to set faults by fault messages
        /// </summary>
        /// <param name="error"></param>
        /// <param name="version"></param>
        /// <param name="fault"></param>
        public void ProvideFault(Exception error, MessageVersion version, ref Message fault)
        {
            // The logger is fetched again on every call, so any value assigned to LogWriter
            // beforehand is replaced here.
            LogWriter = Logger.Instance();
            bool isUnknownException = false;
            try
            {
                var wcfException = error as FaultException;
                if (wcfException != null)
                {
                    if (wcfException.Code.IsSenderFault)  // i.e, Compatibility issue
                    {
                        int messageCode = ExceptionCodes.APP_NOT_COMPATIBLE;
                        LogWriter.Error("GlobalError", "{0}Method: {1}{2}Message:{3}{4}ErrorDetail:{5}", Environment.NewLine, error.TargetSite.Name, Environment.NewLine, "CLC compatibility error detected", Environment.NewLine, error.Message);
                        FaultException<UnexpectedTechnicalExceptionFault> technicalFaultException = new FaultException<UnexpectedTechnicalExceptionFault>(new UnexpectedTechnicalExceptionFault() { ServiceCLCMessage = new ClcMessage() { MessageCode = messageCode } }, messageCode.ToString(), new FaultCode(messageCode.ToString()));
                        MessageFault messageFault = technicalFaultException.CreateMessageFault();
                        fault = Message.CreateMessage(version, messageFault, technicalFaultException.Action);
                        // The flag is true only once a fault has been built, which makes the
                        // fallback below skip this error.
                        isUnknownException = true;
                    }
                    else if(wcfException.Code.Name != string.Empty)
                    {
                        // The fault WCF already made from this FaultException is left as it is, so
                        // the caller gets its typed detail and code unchanged.
                        return;
                    }
                }
            }
            catch (Exception) //Catch exceptions if thrown during customized exceptions handling. 
            {
                // If building the compatibility fault throws, the fallback below still replaces
                // the reply with an UNKNOWN_EXCEPTION fault.
                isUnknownException = false;
            }

            // Reached by non-FaultExceptions, by FaultExceptions with an empty code name and by
            // the catch above.
            if (!isUnknownException)
            {
                LogWriter.Error("GlobalError","{0}Method: {1}{2}Message:{3}", Environment.NewLine, error.TargetSite.Name, Environment.NewLine, error.Message);
                int messageCode = ExceptionCodes.UNKNOWN_EXCEPTION;
                FaultException<UnexpectedTechnicalExceptionFault> technicalFaultException = new FaultException<UnexpectedTechnicalExceptionFault>(new UnexpectedTechnicalExceptionFault() { ServiceCLCMessage = new ClcMessage() { MessageCode = messageCode } },  messageCode.ToString(), new FaultCode(messageCode.ToString()));
                MessageFault messageFault = technicalFaultException.CreateMessageFault();
                fault = Message.CreateMessage(version, messageFault, technicalFaultException.Action);
            }
        }

    }
}
