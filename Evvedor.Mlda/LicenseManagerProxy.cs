/*
 * Exposes each licence-service operation as a one-line method that hands a lambda to the generic
 * Call helper, which owns channel creation, header setup and cleanup. Call builds the factory from
 * EndpointSettings and opens an operation context scope on a new channel. Inside that scope it
 * adds the clc-header and the MldaKey header, runs the lambda, and then closes the factory. On any
 * exception it aborts the factory and rethrows. The key bytes come from MldaPublicKey, which turns
 * a failed load of the CNG key type into an empty key.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.CompilerServices;
using System.Security.Cryptography;
using System.ServiceModel;
using System.ServiceModel.Channels;
using System.Text;
using Evvedor.Common.Configuration;
using Evvedor.Common.Dto.Services.DataContracts;
using Evvedor.Common.Dto.Services.ServiceContracts;
using Evvedor.Common.Service;

namespace Evvedor.Mlda
{
    /// <summary>
    /// WCF client of the licence service's <see cref="ILicenseManager"/> on the endpoint and binding of
    /// <see cref="EndpointSettings"/>. Each call opens its own channel and sends the clc-header (the
    /// protected folder of this assembly and the user) and the caller's ECDH key that the service reads.
    /// A failed call throws to the caller.
    /// </summary>
    public class LicenseManagerProxy
    {
        /// <summary>
        /// Both outgoing headers use this namespace. A WCF header is identified by its name
        /// together with its namespace, so both must agree with what the service reads.
        /// </summary>
        private const string HeaderNamespace = "http://www.jalberio.com/swm/softwareactivationmanager/2017/04";

        public LicenseStatusResponse IsLicensed(LicenseStatusRequest request) => Call(c => c.IsLicensed(request));

        public IEnumerable<LicenseListItem> GetAllLicenses() => Call(c => c.GetAllLicenses());

        public IEnumerable<LicenseDetails> GetAllLicenseDetails() => Call(c => c.GetAllLicenseDetails());

        public IEnumerable<GraceLicenseDetails> GetGraceLicenseDetails() => Call(c => c.GetGraceLicenseDetails());

        public IEnumerable<FeatureInfo> GetFeatureInfo(GetFeatureInfoRequest request) => Call(c => c.GetFeatureInfo(request));

        public IEnumerable<LicenseHistory> ReadLicenseHistory() => Call(c => c.ReadLicenseHistory());

        public ActivatePreviewResponse ProductKeyPreviewDetails(ActivatePreviewRequest request) => Call(c => c.ProductKeyPreviewDetails(request));

        public ActivateResponsev4 ActivateLicense(ActivateRequest request) => Call(c => c.ActivateLicense(request));

        public ActivateResponsev4 ActivateLicenseOffline(ActivateOfflineRequest request) => Call(c => c.ActivateLicenseOffline(request));

        public StartGraceResponse StartGraceLicense(StartGraceRequest request) => Call(c => c.StartGraceLicense(request));

        public DeactivateResponse DeactivateLicense(DeactivateRequest request) => Call(c => c.DeactivateLicense(request));

        public DeactivateOfflineResponse DeactivateOfflineApplyPermission(DeactivateOfflineRequest request) => Call(c => c.DeactivateOfflineApplyPermission(request));

        public ConnectionStatusResponse GetConnectionStatus(ProxyCredentials proxyDetails) => Call(c => c.GetConnectionStatus(proxyDetails));

        public ReadSystemIdResponse GetSystemId() => Call(c => c.GetSystemId());

        public ProxySettingResponse GetProxyDetails() => Call(c => c.GetProxyDetails());

        public ProxySettingResponse SetProxyDetails(ProxySettingRequest request) => Call(c => c.SetProxyDetails(request));

        public GetMachineTagResponse GetMachineTag(GetMachineTagRequest request) => Call(c => c.GetMachineTag(request));

        public SetMachineTagResponse SetMachineTag(SetMachineTagRequest request) => Call(c => c.SetMachineTag(request));

        public GetLicenseReleaseContentResponse GetLicenseReleaseContent(GetLicenseReleaseContentRequest request) => Call(c => c.GetLicenseReleaseContent(request));

        public IEnumerable<ConnectionOption> GetOnlineLicensingOptions(GetConnectionOptionRequest request) => Call(c => c.GetOnlineLicensingOptions(request));

        /// <summary>
        /// Call needs a return type, so the void operation is wrapped in a lambda that returns
        /// true, and that value is discarded.
        /// </summary>
        public void BatchSaveOnlineLicensingOptions(SaveConnectionOptionsRequest request) => Call(c => { c.BatchSaveOnlineLicensingOptions(request); return true; });

        public ConnectionOption ReadConnectionOption(byte[] sourceMessage) => Call(c => c.ReadConnectionOption(sourceMessage));

        private T Call<T>(Func<ILicenseManager, T> operation)
        {
            // A factory per call: a failed call leaves a factory unusable (Mono disposes it).
            var factory = new ChannelFactory<ILicenseManager>(EndpointSettings.ServiceBinding,
                new EndpointAddress(EndpointSettings.ClientEndPointAddress));
            try
            {
                var channel = factory.CreateChannel();
                T result;
                // The scope makes this channel's outgoing headers the current ones, so headers
                // added inside it travel only with the call made inside it.
                using (new OperationContextScope((IContextChannel)channel))
                {
                    // The folder is the directory of this assembly's file. ASCII encoding turns
                    // any non-ASCII character in the path into a question mark before the bytes
                    // are protected.
                    var folder = Path.GetDirectoryName(typeof(LicenseManagerProxy).Assembly.Location);
                    // UserId is the domain name, a backslash and the user name of the account
                    // running the process.
                    var header = new ClcMessageHeader
                    {
                        UserId = Environment.UserDomainName + "\\" + Environment.UserName,
                        Token = EvvedorSecurity.Protect(Encoding.ASCII.GetBytes(folder))
                    };
                    OperationContext.Current.OutgoingMessageHeaders.Add(MessageHeader.CreateHeader("clc-header", HeaderNamespace, header));
                    OperationContext.Current.OutgoingMessageHeaders.Add(MessageHeader.CreateHeader("MldaKey", HeaderNamespace, MldaPublicKey()));
                    // The result is kept in a local so that the scope is disposed before the
                    // factory closes.
                    result = operation(channel);
                }
                // Close is inside the try, so if closing throws, the catch aborts the factory and
                // the exception still reaches the caller.
                factory.Close();
                return result;
            }
            catch
            {
                // Abort drops the factory at once instead of closing it gracefully. The bare throw
                // then rethrows the original exception with its stack trace intact.
                factory.Abort();
                throw;
            }
        }

        private static byte[] MldaPublicKey()
        {
            try
            {
                // A new ECDiffieHellmanCng generates a new key pair, so the public key sent
                // differs from one call to the next.
                return CngPublicKey();
            }
            catch (TypeLoadException)
            {
                // Mono has no ECDiffieHellmanCng: the key is sent empty.
                return new byte[0];
            }
        }

        /// <summary>
        /// NoInlining keeps the reference to ECDiffieHellmanCng inside this method. A missing type
        /// then fails with TypeLoadException when this method is compiled, inside the caller's try,
        /// rather than when MldaPublicKey itself is compiled.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private static byte[] CngPublicKey()
        {
            using (var ecdh = new ECDiffieHellmanCng())
                return ecdh.PublicKey.ToByteArray();
        }
    }
}
