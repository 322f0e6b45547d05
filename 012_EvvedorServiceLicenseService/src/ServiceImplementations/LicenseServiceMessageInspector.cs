using Evvedor.Common.Configuration;
using Evvedor.Common.Dto.Services.DataContracts;
using System;
using System.Security.Cryptography;
using System.IO;
using System.Reflection;
using System.Security.Cryptography.X509Certificates;
using System.ServiceModel;
using System.ServiceModel.Channels;
using System.ServiceModel.Dispatcher;

namespace Evvedor.Service.LicenseService.ServiceImplementations
{
    /// <summary>
    /// License Service message inspector. This class reads the request headers and adds
    /// the encrypted installation folder headers to all the outgoing service replies.
    /// </summary>
    public class LicenseServiceMessageInspector : IDispatchMessageInspector
    {
        private byte[] mldaPublicKey;
        private byte[] token;

        /// <summary>
        /// Invoked after an inbound message has been received but before the message is dispatched to the intended operation.
        /// This function reads the clc header and the caller's public key received in the soap message.
        /// </summary>
        /// <param name="request">The request message.</param>
        /// <param name="channel">The incoming channel.</param>
        /// <param name="instanceContext">The current service instance.</param>
        /// <returns>
        /// The object used to correlate state. This object is passed back in the System.ServiceModel.Dispatcher.IDispatchMessageInspector.BeforeSendReply(System.ServiceModel.Channels.Message@,System.Object) method.
        /// </returns>
        public object AfterReceiveRequest(ref Message request, IClientChannel channel, InstanceContext instanceContext)
        {
            ClcMessageHeader clcHeader = request.Headers.GetHeader<ClcMessageHeader>("clc-header", "http://www.jalberio.com/swm/softwareactivationmanager/2017/04");
            token = clcHeader.Token;

            mldaPublicKey = request.Headers.GetHeader<byte[]>("MldaKey", "http://www.jalberio.com/swm/softwareactivationmanager/2017/04");

            return request;
        }

        /// <summary>
        /// Invoked just before the reply message is returned to the caller. Message headers gets added to this function.
        /// This function derives a shared key with the caller's public key, encrypts the service folder path with it
        /// and adds the public key, the IV, the encrypted path and the protected path to the reply headers.
        /// </summary>
        /// <param name="reply">The reply message to be returned.</param>
        /// <param name="correlationState">The correlation object returned from the System.ServiceModel.Dispatcher.IDispatchMessageInspector.AfterReceiveRequest(System.ServiceModel.Channels.Message@,System.ServiceModel.IClientChannel,System.ServiceModel.InstanceContext)
        /// method.</param>
        public void BeforeSendReply(ref Message reply, object correlationState)
        {
            // ECDiffieHellmanCng is Windows CNG, which Mono lacks: there the reply goes without
            // the CLCKey, IV and CLCRoot headers.
            try
            {
                AddKeyHeaders(reply);
            }
            catch (Exception exception) when (exception is TypeLoadException || exception is PlatformNotSupportedException || exception is NotImplementedException)
            {
            }

            var encodedFolderPath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
            var encryptedPath = EvvedorSecurity.Protect(System.Text.Encoding.UTF8.GetBytes(encodedFolderPath));
            reply.Headers.Add(MessageHeader.CreateHeader("LCRoot", "http://www.jalberio.com/swm/softwareactivationmanager/2017/04", encryptedPath));
        }

        private void AddKeyHeaders(Message reply)
        {
            //ECDH
            ECDiffieHellmanCng ecdh = new ECDiffieHellmanCng();
            ecdh.KeyDerivationFunction = ECDiffieHellmanKeyDerivationFunction.Hash;
            ecdh.HashAlgorithm = CngAlgorithm.Sha256;
            byte[] clcPublicKey = default(byte[]);
            byte[] iv = default(byte[]);
            byte[] clcRoot = default(byte[]);

            using (var x = ecdh)
            {
                clcPublicKey = x.PublicKey.ToByteArray();
                var mldaKey = x.DeriveKeyMaterial(CngKey.Import(mldaPublicKey, CngKeyBlobFormat.EccPublicBlob));
                EncryptMessage(mldaKey, Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), out clcRoot, out iv);
            }

            reply.Headers.Add(MessageHeader.CreateHeader("CLCKey", "http://www.jalberio.com/swm/softwareactivationmanager/2017/04", clcPublicKey));
            reply.Headers.Add(MessageHeader.CreateHeader("IV", "http://www.jalberio.com/swm/softwareactivationmanager/2017/04", iv));
            reply.Headers.Add(MessageHeader.CreateHeader("CLCRoot", "http://www.jalberio.com/swm/softwareactivationmanager/2017/04", clcRoot));
        }

        /// <summary>
        /// This function is used to encrypt File path (LCRoot).
        /// </summary>
        /// <param name="mldaKey">The derived shared key.</param>
        /// <param name="message">The text to encrypt.</param>
        /// <param name="encryptedMessage">The encrypted text.</param>
        /// <param name="iv">The initialization vector used.</param>
        private void EncryptMessage(byte[] mldaKey, string message, out byte[] encryptedMessage, out byte[] iv)
        {
            using (Aes aesAlg = new AesCryptoServiceProvider())
            {
                aesAlg.Key = mldaKey;
                iv = aesAlg.IV;

                // Create an encryptor to perform the stream transform.
                ICryptoTransform encryptor = aesAlg.CreateEncryptor();

                // Create the streams used for encryption.
                using (MemoryStream msEncrypt = new MemoryStream())
                {
                    using (CryptoStream csEncrypt = new CryptoStream(msEncrypt, encryptor, CryptoStreamMode.Write))
                    {
                        //Write all data to the stream.
                        byte[] data = System.Text.Encoding.UTF8.GetBytes(message);
                        csEncrypt.Write(data, 0, data.Length);
                        csEncrypt.Close();
                        encryptedMessage = msEncrypt.ToArray();
                    }
                }
            }
        }
    }
}
