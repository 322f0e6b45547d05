/*
 * Reads a device's certificate data in one bus round trip and returns it as a CertificateSet. It
 * builds an operational-credentials reference for the target device, asks for properties 2428u and
 * 1806u together, and then picks both values out of the reply by that same reference.
 */
using SolreTra.Tools.Switchboard;
using System;
using System.Threading.Tasks;
using System.Threading;
using SolreTra.Tools.Garvevex.DataTypes;
using PDMR = SolreTra.Tools.Garvevex.DeviceMessaging.Requests;

namespace SolreTra.Tools.Garvevex.DeviceMessaging.Certificates.Handlers
{
    public class HandleGetCertificates : RequestHandler<Adapter, Requests.GetCertificates, CertificateSet>
    {
        #region Protected Override Methods

        protected async override Task<CertificateSet> Work(CancellationToken cancellationToken)
        {
            GarvevexReference reference = CrossLayerObjectReferenceExtensions.MakeOperationalCredentialsReference(this.Request.TargetDevice);

            var request = new PDMR.ReadPropertyMultiple(reference, new uint[] { 2428u, 1806u });
            var data = await this.Bus.Submit(request, cancellationToken).ConfigureAwait(continueOnCapturedContext: false);

            // If property 2428u is not an OctetString, the as cast yields null rather than
            // throwing, and that null is passed on to the constructor.
            var certificate = data[reference][2428u] as OctetString;
            var tracking = data[reference][1806u].ToListDataType();

            // A failure while building the set is rethrown together with the raw reply data.
            try
            {
                return new CertificateSet(this.Request.TargetDevice, certificate, tracking);
            }
            catch (Exception e)
            {
                throw new UnexpectedDataException(data, e);
            }
        }

        #endregion Protected Override Methods
    }
}
