/*
 * Sends user command 5686u to the target reference and reports success. It attaches a local error
 * handler that turns code 33106 into DeviceBusyException and leaves every other code to the
 * default handler.
 */
using SolreTra.Tools.Switchboard;
using System;
using System.Threading;
using System.Threading.Tasks;
using PDMR = SolreTra.Tools.Garvevex.DeviceMessaging.Requests;

namespace SolreTra.Tools.Garvevex.DeviceMessaging.Certificates.Handlers
{
    public class HandlePruneSigningCertificate : RequestHandler<Adapter, Requests.PruneSigningCertificate, bool>
    {
        #region Protected Override Methods

        protected async override Task<bool> Work(CancellationToken cancellationToken)
        {
            PDMR.SendCommand request = PDMR.SendCommand.UserCommand(this.Request.TargetReference, 5686u);
            // The handler is set before Submit so the request already carries it when it is sent.
            request.ErrorHandler = ErrorHandler;

            await this.Bus.Submit(request, cancellationToken).ConfigureAwait(continueOnCapturedContext: false);

            // This method has no false path: it returns true or ends with an exception.
            return true;
        }

        #endregion Protected Override Methods

        #region Internal Static Methods

        internal static void ErrorHandler(uint code, PDMR.SendCommand command)
        {
            // Configuration Locked (33106)
            if (code == 33106)
            {
                throw new DeviceBusyException(code, command);
            }

            // Every code other than 33106 reaches this call.
            PDMR.SendCommand.DefaultErrorHandler(code, command);
        }

        #endregion Internal Static Methods
    }
}
