/*
 * Asks the target for a certificate signing request by sending internal command 777u, then parses
 * the returned list of values into a CertificateSigningRequest. A local error handler maps code
 * 295 to DeviceBusyException and passes every other code to the default handler. A parse failure
 * of type ArgumentException is rethrown as UnexpectedDataException with the raw values attached.
 */
using SolreTra.Tools.Switchboard;
using System;
using System.Collections.Generic;
using System.Threading;
using System.Threading.Tasks;
using SolreTra.Tools.Garvevex.DataTypes;
using SolreTra.Tools.Garvevex.DeviceMessaging.Certificates.Requests;
using PDMR = SolreTra.Tools.Garvevex.DeviceMessaging.Requests;

namespace SolreTra.Tools.Garvevex.DeviceMessaging.Certificates.Handlers
{
    public class HandleReadCertificateSigningRequest : RequestHandler<Adapter, ReadCertificateSigningRequest, CertificateSigningRequest>
    {
        #region Protected Override Methods

        protected async override Task<CertificateSigningRequest> Work(CancellationToken cancellationToken)
        {
            PDMR.SendCommand request = PDMR.SendCommand.InternalCommand(this.Request.TargetReference, 777u);
            request.ErrorHandler = ErrorHandler;

            IList<IDataTypeValue> data = await this.Bus.Submit(request, cancellationToken).ConfigureAwait(continueOnCapturedContext: false);

            try
            {
                return CertificateSigningRequest.Parse(this.Request.TargetReference, data);
            }
            catch (ArgumentException e)
            {
                throw new UnexpectedDataException(data, e);
            }
        }

        #endregion Protected Override Methods

        #region Internal Static Methods

        internal static void ErrorHandler(uint code, PDMR.SendCommand command)
        {
            // Last Attempt Failed (295)
            if (code == 295)
            {
                throw new DeviceBusyException(code, command);
            }

            // Any code other than 295 takes this default path.
            PDMR.SendCommand.DefaultErrorHandler(code, command);
        }

        #endregion Internal Static Methods
    }
}
