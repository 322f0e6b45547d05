using Microsoft.AspNetCore.Http;
using Microsoft.Extensions.Logging;
using Microsoft.Extensions.Primitives;
using Org.BouncyCastle.Crypto;
using Org.BouncyCastle.Crypto.Asymmetric;
using Org.BouncyCastle.Crypto.Fips;
using Org.BouncyCastle.Security;
using System.Security.Cryptography;
using System.Text;

namespace Evvedor.Service.NextGen.Api.Services
{
    public class DHMiddleware
    {
        private readonly RequestDelegate _next;
        private readonly ILogger<DHMiddleware> _log;
        private byte[] _publicKey;
        private readonly object _keyLock = new object();

        public DHMiddleware(RequestDelegate next, ILoggerFactory loggerFactory)
        {
            _next = next;
            _log = loggerFactory.CreateLogger<DHMiddleware>();
        }

        public async Task InvokeAsync(HttpContext context)
        {
            _log.LogInformation("Invoke DHMiddleware");

            if (new List<string> { "islicensed", "getfeatureinfo", "registerfeature", "deregisterfeature", "updateconnectedcount", "licenses" }
                .Any(s => context.Request.Path.StartsWithSegments("/sm/api/v1/" + s)))
            {
                // Add NextGenPublicKey in the response header
                byte[] responsePublicKey = null;
                context.Response.OnStarting(() =>
                {
                    if (responsePublicKey != null)
                    {
                        context.Response.Headers.Add("NextGenPublicKey", Convert.ToBase64String(responsePublicKey));
                    }
                    return Task.CompletedTask;
                });

                // Temporarily replace the body stream to capture the response
                var originalBodyStream = context.Response.Body;

                using (var responseBodyStream = new MemoryStream())
                {
                    context.Response.Body = responseBodyStream;
                    await _next(context);  // Pass the request to the next middleware or endpoint

                    // Read the response body
                    responseBodyStream.Seek(0, SeekOrigin.Begin);
                    var responseBodyString = await new StreamReader(responseBodyStream).ReadToEndAsync();

                    // Encrypt response body
                    if (context.Request.Headers.TryGetValue("MldaPublicKey", out StringValues mldaPublicKeyForgeAPIEncString))
                    {
                        byte[] aesKey;
                        lock (_keyLock)
                        {
                            aesKey = DeriveAesKey(Convert.FromBase64String(mldaPublicKeyForgeAPIEncString!), "<PREPEND_SECRET>", "<APPEND_SECRET>");
                            responsePublicKey = _publicKey;
                        }

                        byte[] cipherBytes;
                        byte[] ivBytes = new byte[16];

                        cipherBytes = AesEncryptionHelper.EncryptStringToBytes_Aes(responseBodyString, aesKey, ivBytes);

                        context.Response.Body = originalBodyStream;

                        context.Response.ContentLength = cipherBytes.Length;
                        await context.Response.Body.WriteAsync(cipherBytes, 0, cipherBytes.Length);
                    }
                    else
                    {
                        context.Response.Body = originalBodyStream;
                        responseBodyStream.Seek(0, SeekOrigin.Begin);
                        await responseBodyStream.CopyToAsync(originalBodyStream);
                    }
                }
            }
            else
            {
                await _next(context);  // Pass the request to the next middleware or endpoint
            }
        }

        private AsymmetricECPrivateKey GenerateAsymmetricECKeys()
        {
            _log.LogInformation("Generate asymmetric EC Public Key and Private Key");

            // Set up the service registrar to enforce FIPS approved mode
            CryptoServicesRegistrar.SetApprovedOnlyMode(true);

            var secRand = new SecureRandom();

            var secRand2 = CryptoServicesRegistrar.CreateService(FipsDrbg.Sha256).FromEntropySource(secRand, true)
                .SetPersonalizationString(StringToByteArray(string.Empty)).Build(secRand.GenerateSeed(16), true, StringToByteArray(string.Empty));

            var keyPair = GenerateECKeyPairForDH(secRand2);

            // Keep the encoded public key
            _publicKey = keyPair.PublicKey.GetEncoded();

            return keyPair.PrivateKey;
        }

        private AsymmetricKeyPair<AsymmetricECPublicKey, AsymmetricECPrivateKey> GenerateECKeyPairForDH(SecureRandom secRand)
        {
            _log.LogInformation("Generate EC Key Pair For DH");

            // Define EC key pair generation parameters for a specific curve (e.g., P-256)
            var keyGenParam = new FipsEC.KeyGenerationParameters(FipsEC.DomainParams.P256).For(FipsEC.Cdh);
            var keyPairGenerator = CryptoServicesRegistrar.CreateGenerator(keyGenParam, secRand);

            // Generate EC key pairs (public and private)
            var keyPair = keyPairGenerator.GenerateKeyPair();

            return keyPair;
        }

        private byte[] DeriveAesKey(byte[] otherPartyPublicKey, string prependSecret = "", string appendSecret = "", int keySize = 32)
        {
            _log.LogInformation("Derive the AES key using the shared secret and optional secrets");

            // Convert the public key bytes to AsymmetricECPublicKey
            var recipientPublic = new AsymmetricECPublicKey(FipsEC.Alg, otherPartyPublicKey);

            // Generate a new key pair and keep the private key
            var initiatorPrivateKey = GenerateAsymmetricECKeys();

            // Perform ECDH to derive a shared secret
            var sharedSecret = InitiateAgreementBasic(initiatorPrivateKey, recipientPublic);

            // Hash the shared secret together with the optional secrets to derive an AES key
            using (var sha256 = SHA256.Create())
            {
                // Convert secrets to bytes
                byte[] prependSecretBytes = Encoding.UTF8.GetBytes(prependSecret);
                byte[] appendSecretBytes = Encoding.UTF8.GetBytes(appendSecret);

                // Concatenate all parts
                byte[] combinedSecret = new byte[prependSecretBytes.Length + sharedSecret.Length + appendSecretBytes.Length];
                Buffer.BlockCopy(prependSecretBytes, 0, combinedSecret, 0, prependSecretBytes.Length);
                Buffer.BlockCopy(sharedSecret, 0, combinedSecret, prependSecretBytes.Length, sharedSecret.Length);
                Buffer.BlockCopy(appendSecretBytes, 0, combinedSecret, prependSecretBytes.Length + sharedSecret.Length, appendSecretBytes.Length);

                // Compute the hash of the combined secret
                byte[] hashedSecret = sha256.ComputeHash(combinedSecret);

                // Truncate the hash to the desired key size (e.g., 256 bits for AES-256)
                byte[] aesKey = new byte[keySize];
                Buffer.BlockCopy(hashedSecret, 0, aesKey, 0, keySize);

                return aesKey;
            }
        }

        private byte[] InitiateAgreementBasic(AsymmetricECPrivateKey initiatorPrivate, AsymmetricECPublicKey recipientPublic)
        {
            _log.LogInformation("Initiate agreement basic");

            var initiator = CryptoServicesRegistrar.CreateService(initiatorPrivate)
                .CreateAgreementCalculator(FipsEC.Cdh);

            // initiation value for key generation (calculated by sending party)
            var initiatorZ = initiator.Calculate(recipientPublic);

            return initiatorZ;
        }

        private static byte[] StringToByteArray(string str)
        {
            return Encoding.UTF8.GetBytes(str);
        }

    }
}
