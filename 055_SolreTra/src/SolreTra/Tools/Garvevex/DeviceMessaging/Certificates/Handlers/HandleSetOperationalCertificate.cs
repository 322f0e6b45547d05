/*
 * Installs an operational certificate on a device. The certificate's PEM data is wrapped in an
 * OctetString and sent as user command 5682u, with a handler that translates device error codes
 * into typed exceptions. The handler sorts codes into inconsistent device state (no matching CSR,
 * or the signing certificate is absent), unacceptable certificate (signature, revocation, date,
 * encoding and parse failures), device busy, and missing parameter. Any other code goes to the
 * default handler.
 */
using SolreTra.Tools.Garvevex.DataTypes;
using SolreTra.Tools.Switchboard;
using System.Threading;
using System.Threading.Tasks;
using PDMR = SolreTra.Tools.Garvevex.DeviceMessaging.Requests;

namespace SolreTra.Tools.Garvevex.DeviceMessaging.Certificates.Handlers
{
    public class HandleSetOperationalCertificate : RequestHandler<Adapter, Certificates.Requests.SetOperationalCertificate, bool>
    {
        #region Protected Override Methods

        protected async override Task<bool> Work(CancellationToken cancellationToken)
        {
            // The PEM data is sent as a single octet-string parameter of the command.
            PDMR.SendCommand request = PDMR.SendCommand.UserCommand(this.Request.TargetReference, 5682u, new OctetString(this.Request.Certificate.GetPemCertificateData()));
            request.ErrorHandler = ErrorHandler;

            await this.Bus.Submit(request, cancellationToken).ConfigureAwait(continueOnCapturedContext: false);

            // Always true; failures show up as exceptions, not as a false result.
            return true;
        }

        #endregion Protected Override Methods

        #region Internal Static Methods

        internal static void ErrorHandler(uint code, PDMR.SendCommand command)
        {
            // Every case throws, so there is no fall-through between cases, and only codes that
            // are not listed reach the default handler; for example, 33106 becomes
            // DeviceBusyException, while code 1 goes on to DefaultErrorHandler.
            switch (code)
            {
                // No Matching CSR Found (1039)
                case (1039):
                    // Codes 1039 and 12090 point to missing prior state on the device rather than
                    // to a bad certificate, so they use InconsistentDeviceStateException.
                    throw new InconsistentDeviceStateException(code, "The certificate does not match the current CSR, or there was no prior CSR available.", command);

                // Signature Validation Failed (33880)
                case (33880):
                    throw new UnacceptableCertificateException(code, "The certificate had a bad signature and could not be verified.", command);

                // Unsupported Signature Type (12096)
                case (12096):
                    throw new UnacceptableCertificateException(code, "The certificate had an unsupported signature type.", command);

                // Certificate In Revocation List (34746)
                case (34746):
                    throw new UnacceptableCertificateException(code, "The certificate was on the revocation list of the signing certificate.", command);

                // Not Valid Before Certificate Start Date (12098)
                case (12098):
                    throw new UnacceptableCertificateException(code, "The current date is earlier than the start date of the certificate.", command);

                // Not Valid After Certificate End Date (12099)
                case (12099):
                    throw new UnacceptableCertificateException(code, "The current date is later than the end date of the certificate.", command);

                // Encoding Validation Failed (12100)
                case (12100):
                    throw new UnacceptableCertificateException(code, "The certificate data is in an unsupported format.", command);

                // Unable To Parse Payload (518)
                case (518):
                    throw new UnacceptableCertificateException(code, "There was an error in validation while processing the certificate data.", command);

                // Signing Cert Not Present For Op Cert (12090)
                case (12090):
                    throw new InconsistentDeviceStateException(code, "The signing certificate for this operational certificate was not present.", command);

                // Configuration Locked (33106)
                case (33106):
                    throw new DeviceBusyException(code, command);

                // Missing Required Parameter (34055)
                case (34055):
                    throw new MissingParameterException(code, command);
            }

            // Reached only for codes that none of the switch cases handle.
            PDMR.SendCommand.DefaultErrorHandler(code, command);
        }

        #endregion Internal Static Methods
    }
}
