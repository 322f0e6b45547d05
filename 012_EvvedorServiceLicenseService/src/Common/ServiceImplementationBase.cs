using Evvedor.Common.Configuration;
using Evvedor.Common.Dto.Common.Exceptions;
using Evvedor.Common.Dto.Common.FaultContracts;
using Evvedor.Common.Dto.Services.DataContracts;
using Evvedor.Common.Exceptions;
using Evvedor.Common.Logging;
using Evvedor.Common.Logging.Impl;
using Evvedor.Service.Constants;
using Evvedor.Service.Constants.Properties;
using System;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Security.Cryptography.X509Certificates;
using System.ServiceModel;
using System.ServiceModel.Channels;
using Microsoft.Win32.SafeHandles;

namespace Evvedor.Service.LicenseService.Common
{
    /// <summary>
    /// CLC root implementation base, acts as base class for all the service impl classs.
    /// </summary>
    public class ServiceImplementationBase : IDisposable
    {
        // Track whether Dispose has been called. 
        private bool _disposed;

        private readonly SafeHandle _handle = new SafeFileHandle(IntPtr.Zero, true);

        /// <summary>
        /// License Service validates requests from other EVVEDOR components using certificates until version 5. Version 4(EVVEDOR 5.0) is the last version, 
        /// using certificates for validation. Version 5 (EVVEDOR Standard) uses API access token for validation.
        /// </summary>
        private const int ValidateOldCertificateVersion = 4; // 4 is the last version validating based on Certificate. We should increment this value with every release that uses certificates. 

        /// <summary>
        /// Gets/Sets whether calling assembly is high version than license service.
        /// </summary>
        protected bool IsCurrentAssemblyHigher { get; set; }

        /// <summary>
        /// Logger instance
        /// </summary>
        protected ILogger LogWriter { get; set; }

        /// <summary>
        /// Creates the typed object and prior to invoking method which allows to perform any sort of authentication before the operation.
        /// </summary>
        protected ServiceImplementationBase()
        {
            LogWriter = Logger.Instance();

            string path = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
            ValidateAssembly(path, false);
        }

        /// <summary>
        /// Checks the clc root authentication before implementing the operation.
        /// </summary>
        protected void AuthorizeHeader(bool authorizationIsRequired = true)
        {
            try
            {
                MessageHeaders msgHeader = OperationContext.Current.IncomingMessageHeaders;
                ClcMessageHeader clcMesgHeader;
                int index = msgHeader.FindHeader("clc-header", "http://www.jalberio.com/swm/softwareactivationmanager/2017/04");

                if (index >= 0)
                {
                    clcMesgHeader = msgHeader.GetHeader<ClcMessageHeader>(index);
                }
                else
                {
                    throw new AuthorizationException(new ClcMessage(ExceptionCodes.AUTHORIZATION_ERROR, "Invalid request"));
                }

                if (clcMesgHeader.Token.Length == 0)
                {
                    throw new AuthorizationException(new ClcMessage(ExceptionCodes.AUTHORIZATION_ERROR, "Invalid request"));
                }

                byte[] randomvalue = EvvedorSecurity.Unprotect(clcMesgHeader.Token);
                string calling_process_exe = System.Text.Encoding.ASCII.GetString(randomvalue);

                //validate assemblies in the folder
                ValidateAssembly(calling_process_exe, true, authorizationIsRequired);

                if (string.IsNullOrWhiteSpace(clcMesgHeader.UserId))
                {
                    throw new AuthorizationException(new ClcMessage(ExceptionCodes.AUTHORIZATION_ERROR, "Invalid request"));
                }
                ClcConstants.LoggedInUserName = clcMesgHeader.UserId;

            }
            catch (AuthorizationException authorizationException)
            {
                HandleAuthorizationException(authorizationException, authorizationException.CLCMessage.MessageCode.ToString());
            }
            catch (FaultException<AuthorizationFault>)
            {
                throw;
            }
            catch (Exception)
            {
                HandleAuthorizationException(new AuthorizationException(new ClcMessage(ExceptionCodes.AUTHORIZATION_ERROR, "Invalid request")), "Invalid request");
            }
        }

        /// <summary>
        /// Throws 'Activate license' Fault Exception.
        /// </summary>
        /// <param name="e">The exception.</param>
        /// <param name="eventId">The event id.</param>
        protected void HandleActivateLicenseException(ActivateLicenseException e, string eventId)
        {
            throw new FaultException<ActivateLicenseFault>(new ActivateLicenseFault(e.CLCMessage), e.CLCMessage.MessageCode.ToString(), new FaultCode(e.CLCMessage.MessageCode.ToString()));
        }

        /// <summary>
        /// Handles Exception of ApiConnectionException type and throws FaultException
        /// </summary>
        /// <param name="e"></param>
        /// <param name="eventId"></param>
        protected void HandleApiConnectionException(ApiConnectionException e, string eventId)
        {
            throw new FaultException<ApiConnectionFault>(new ApiConnectionFault(e.CLCMessage), e.CLCMessage.MessageCode.ToString(), new FaultCode(e.CLCMessage.MessageCode.ToString()));
        }

        /// <summary>
        /// Handles Exception of AuthorizationException type and throws FaultException
        /// </summary>
        /// <param name="e"></param>
        /// <param name="eventId"></param>
        protected void HandleAuthorizationException(AuthorizationException e, string eventId)
        {
            throw new FaultException<AuthorizationFault>(new AuthorizationFault(e.CLCMessage), e.CLCMessage.Message, new FaultCode(e.CLCMessage.MessageCode.ToString()));
        }

        /// <summary>
        /// Handles Exception of ConcurrentUpdateException type and throws FaultException
        /// </summary>
        /// <param name="e"></param>
        /// <param name="eventId"></param>
        protected void HandleConcurrentUpdateException(ConcurrentUpdateException e, string eventId)
        {
            LogWriter.Error("HandleConcurrentUpdateException", string.Format("{0} {1}", e.CLCMessage.MessageCode.ToString(), e.CLCMessage.Message));
            throw new FaultException<SystemIdReadFault>(new SystemIdReadFault(e.CLCMessage), e.CLCMessage.MessageCode.ToString(), new FaultCode(e.CLCMessage.MessageCode.ToString()));
        }

        /// <summary>
        /// Handles Exception of InvalidInputException type and throws FaultException
        /// </summary>
        /// <param name="e"></param>
        /// <param name="eventId"></param>
        protected void HandleInvalidInputException(InvalidInputException e, string eventId)
        {
            LogWriter.Warning(eventId, string.Format("{0} {1}", e.CLCMessage.MessageCode.ToString(), e.CLCMessage.Message));
            throw new FaultException<InvalidInputFault>(new InvalidInputFault(e.CLCMessage), e.CLCMessage.MessageCode.ToString(), new FaultCode(e.CLCMessage.MessageCode.ToString()));
        }

        /// <summary>
        /// Handles Exception of RegisterFeatureException type and throws FaultException
        /// </summary>
        /// <param name="e"></param>
        /// <param name="eventId"></param>
        protected void HandleRegisterFeatureException(RegisterFeatureException e, string eventId)
        {
            throw new FaultException<RegisterFeatureFault>(new RegisterFeatureFault(e.CLCMessage), e.CLCMessage.MessageCode.ToString(), new FaultCode(e.CLCMessage.MessageCode.ToString()));
        }

        /// <summary>
        /// Handles Exception of LicenseReadException type and throws FaultException
        /// </summary>
        /// <param name="e"></param>
        /// <param name="eventId"></param>
        protected void HandleLicenseReadException(LicenseReadException e, string eventId)
        {
            throw new FaultException<LicenseReadFault>(new LicenseReadFault(e.CLCMessage), e.CLCMessage.MessageCode.ToString(), new FaultCode(e.CLCMessage.MessageCode.ToString()));
        }

        /// <summary>
        /// Handles Exception of LicenseRevocationException type and throws FaultException
        /// </summary>
        /// <param name="e"></param>
        /// <param name="eventId"></param>
        protected void HandleLicenseRevocationException(LicenseRevocationException e, string eventId)
        {
            throw new FaultException<LicenseRevocationFault>(new LicenseRevocationFault(e.CLCMessage), e.CLCMessage.MessageCode.ToString(), new FaultCode(e.CLCMessage.MessageCode.ToString()));
        }

        /// <summary>
        /// Handles Exception of LicenseValidationException type and throws FaultException
        /// </summary>
        /// <param name="e"></param>
        /// <param name="eventId"></param>
        protected void HandleLicenseValidationException(LicenseValidationException e, string eventId)
        {
            throw new FaultException<LicenseValidationFault>(new LicenseValidationFault(e.CLCMessage), e.CLCMessage.MessageCode.ToString(), new FaultCode(e.CLCMessage.MessageCode.ToString()));
        }

        /// <summary>
        /// Handles Exception of SystemIdReadException type and throws FaultException
        /// </summary>
        /// <param name="e"></param>
        /// <param name="eventId"></param>
        protected void HandleSystemIdReadException(SystemIdReadException e, string eventId)
        {
            throw new FaultException<SystemIdReadFault>(new SystemIdReadFault(e.CLCMessage), e.CLCMessage.MessageCode.ToString(), new FaultCode(e.CLCMessage.MessageCode.ToString()));
        }

        /// <summary>
        /// Handles General Exception and throws FaultException
        /// </summary>
        /// <param name="e"></param>
        /// <param name="eventId"></param>
        protected void HandleUnexpectedException(Exception e, string eventId)
        {
            if (e is AuthorizationException)
            {
                HandleAuthorizationException((AuthorizationException)e, eventId);
            }
            if (e is ConcurrentUpdateException)
            {
                HandleConcurrentUpdateException((ConcurrentUpdateException)e, eventId);
            }
            if (e is LicenseRevocationException)
            {
                HandleLicenseRevocationException((LicenseRevocationException)e, eventId);
            }

            LogWriter.Trace(eventId, Resource.CLC_UNEXPECTED_ERROR, e.Message);
            string messageCode = ExceptionCodes.UNKNOWN_EXCEPTION.ToString();
            throw new FaultException<UnexpectedTechnicalExceptionFault>(new UnexpectedTechnicalExceptionFault(messageCode), messageCode, new FaultCode(messageCode));
        }

        /// <summary>
        /// Handles exception of type MachineTagException and throws FaultException.
        /// </summary>
        /// <param name="e"></param>
        /// <param name="eventId"></param>
        protected void HandleMachineTagException(MachineTagException e, string eventId)
        {
            throw new FaultException<MachineTagFault>(new MachineTagFault(e.CLCMessage), e.CLCMessage.MessageCode.ToString(), new FaultCode(e.CLCMessage.MessageCode.ToString()));
        }

        /// <summary>
        /// Valids the certificate of the given path. If invalid it logs and throws exceptions.
        /// </summary>
        /// <param name="path">The path.</param>
        /// <param name="isHeader">Whether call is from AuthorizeHeader method (true) or from the constructor (false).</param>
        /// <param name="validateRequestForCertificate">Whether callers of the same major version are checked for a valid certificate.</param>
        private void ValidateAssembly(string path, bool isHeader = true, bool validateRequestForCertificate = true)
        {
            var files = Directory.GetFiles(path, "Evvedor.*.dll");
            AssemblyName asmLicenseService = Assembly.GetExecutingAssembly().GetName();

            foreach (string file in files)
            {
                AssemblyName asmCaller = AssemblyName.GetAssemblyName(file);

                if (asmCaller.Name.Equals("Evvedor.Mlda") || asmCaller.Name.Equals("Evvedor.FtrReg"))
                {
                    LogWriter.Trace("LicenseService", "License service consumer: {0}, version: {1}", asmCaller.Name, asmCaller.Version);
                }

                if (asmLicenseService.Version.Major > asmCaller.Version.Major)
                {
                    IsCurrentAssemblyHigher = true;
                }

                if ((asmCaller.Version.Major > asmLicenseService.Version.Major) ||
                    (asmCaller.Version.Major == asmLicenseService.Version.Major && asmCaller.Version.Minor > asmLicenseService.Version.Minor))
                {
                    this.LogWriter.Error("LicenseService", "{0} {1} incompatible with {2} {3}", asmLicenseService.Name, asmLicenseService.Version.ToString(), asmCaller.Name, asmCaller.Version.ToString());
                    HandleAuthorizationException(new AuthorizationException(new ClcMessage(ExceptionCodes.APP_NOT_COMPATIBLE, ((int)ExceptionCodes.APP_NOT_COMPATIBLE).ToString())), "LicenseService");
                }

                // Validate the request. 
                if (isHeader)
                {
                    if (asmCaller.Version.Major < ValidateOldCertificateVersion)
                    {
                        if (!ValidateOldCertificate(file))
                        {
                            this.LogWriter.Error("LicenseService", "Assembly validation failed for {0}", file);
                            HandleAuthorizationException(new AuthorizationException(new ClcMessage(ExceptionCodes.APP_NOT_COMPATIBLE, ((int)ExceptionCodes.APP_NOT_COMPATIBLE).ToString())), "LicenseService");
                        }
                    }
                    else if (asmCaller.Version.Major.Equals(asmLicenseService.Version.Major))
                    {
                        if (validateRequestForCertificate && !EvvedorCertificateValidator.ValidateCertificate(file))
                        {
                            this.LogWriter.Error("LicenseService", "Assembly validation failed for {0}", file);
                            HandleAuthorizationException(new AuthorizationException(new ClcMessage(ExceptionCodes.APP_NOT_COMPATIBLE, ((int)ExceptionCodes.APP_NOT_COMPATIBLE).ToString())), "LicenseService");
                        }
                    }
                }
                else if (!EvvedorCertificateValidator.ValidateCertificate(file))
                {
                    this.LogWriter.Error("LicenseService", "Assembly validation failed for {0}", file);
                    HandleAuthorizationException(new AuthorizationException(new ClcMessage(ExceptionCodes.APP_NOT_COMPATIBLE, ((int)ExceptionCodes.APP_NOT_COMPATIBLE).ToString())), "LicenseService");
                }
            }

            if (!ThalesValidator.ValidateThalesLibraries())
            {
                this.LogWriter.Error("LicenseService", "Thales assembly validation failed.");
                HandleAuthorizationException(new AuthorizationException(new ClcMessage(ExceptionCodes.APP_NOT_COMPATIBLE, ((int)ExceptionCodes.APP_NOT_COMPATIBLE).ToString())), "LicenseService");
            }
        }

        #region IDisposable Support

        /// <summary>
        /// Public implementation of Dispose pattern callable by consumers. 
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Protected implementation of Dispose pattern. 
        /// </summary>
        /// <param name="disposing"></param>
        protected virtual void Dispose(bool disposing)
        {
            if (this._disposed)
                return;
            if (disposing) { _handle.Dispose(); }

            _disposed = true;
        }

        /// <summary>
        /// Validates the old certificate.
        /// </summary>
        /// <param name="appName">Name of the application.</param>
        /// <returns></returns>
        private bool ValidateOldCertificate(string appName)
        {
            try
            {
                X509Certificate cert = X509Certificate.CreateFromSignedFile(appName);
                X509Certificate2 signerCertificate = new X509Certificate2(cert);

                if (signerCertificate.GetNameInfo(X509NameType.SimpleName, false) != "Dranotra Controls, Inc.")
                {
                    return false;
                }
            }
            catch (Exception)
            {
                return false;
            }

            return true;
        }

        private static readonly object LockObject = new object();

        #endregion IDisposable Support

    }
}
