// Stand-in for the members of the BouncyCastle FIPS .NET API that 035's DHMiddleware calls
// (EC key pairs on P-256, cofactor Diffie-Hellman, a SHA-256 DRBG). The API is not served by any
// registry; the work is handed on to System.Security.Cryptography (ECDiffieHellman, RandomNumberGenerator).
using System;
using System.Security.Cryptography;
using Org.BouncyCastle.Crypto.Asymmetric;
using Org.BouncyCastle.Crypto.Fips;
using Org.BouncyCastle.Security;

namespace Org.BouncyCastle.Security
{
    public class SecureRandom
    {
        public virtual void NextBytes(byte[] bytes) { RandomNumberGenerator.Fill(bytes); }

        public byte[] GenerateSeed(int length)
        {
            var seed = new byte[length];
            NextBytes(seed);
            return seed;
        }
    }
}

namespace Org.BouncyCastle.Crypto
{
    public class AsymmetricKeyPair<TPublic, TPrivate>
    {
        public AsymmetricKeyPair(TPublic publicKey, TPrivate privateKey) { PublicKey = publicKey; PrivateKey = privateKey; }
        public TPublic PublicKey { get; }
        public TPrivate PrivateKey { get; }
    }

    public interface IAgreementCalculator<TPublic>
    {
        byte[] Calculate(TPublic otherPublicKey);
    }

    /// <summary>
    /// SetApprovedOnlyMode has an empty body here, so nothing is refused. In BouncyCastle FIPS it
    /// switches approved-only mode, in which non-approved algorithms are refused.
    /// </summary>
    public static class CryptoServicesRegistrar
    {
        /// <summary>Everything handed on to System.Security.Cryptography here is an approved algorithm.</summary>
        public static void SetApprovedOnlyMode(bool approvedOnly) { }

        public static FipsDrbg.Builder CreateService(FipsDrbg.Parameters parameters) { return new FipsDrbg.Builder(parameters); }

        public static FipsEC.AgreementService CreateService(AsymmetricECPrivateKey privateKey) { return new FipsEC.AgreementService(privateKey); }

        public static FipsEC.KeyPairGenerator CreateGenerator(FipsEC.KeyGenerationParameters parameters, SecureRandom random)
        {
            return new FipsEC.KeyPairGenerator(parameters, random);
        }
    }
}

namespace Org.BouncyCastle.Crypto.Asymmetric
{
    public class AsymmetricECPublicKey
    {
        internal readonly ECParameters Parameters;

        internal AsymmetricECPublicKey(ECParameters parameters) { Parameters = parameters; }

        /// <summary>Reads an X.509 SubjectPublicKeyInfo encoding.</summary>
        public AsymmetricECPublicKey(FipsEC.Algorithm algorithm, byte[] encoding)
        {
            using (var ec = ECDiffieHellman.Create())
            {
                ec.ImportSubjectPublicKeyInfo(encoding, out _);
                Parameters = ec.ExportParameters(false);
            }
        }

        /// <summary>The X.509 SubjectPublicKeyInfo encoding.</summary>
        public byte[] GetEncoded()
        {
            using (var ec = ECDiffieHellman.Create(Parameters))
                return ec.ExportSubjectPublicKeyInfo();
        }
    }

    public class AsymmetricECPrivateKey
    {
        internal readonly ECParameters Parameters;

        internal AsymmetricECPrivateKey(ECParameters parameters) { Parameters = parameters; }
    }
}

namespace Org.BouncyCastle.Crypto.Fips
{
    public static class FipsDrbg
    {
        public static readonly Parameters Sha256 = new Parameters("SHA256");

        public class Parameters
        {
            internal Parameters(string name) { Name = name; }
            public string Name { get; }
        }

        public class Builder
        {
            private readonly Parameters _parameters;
            private SecureRandom _entropySource;
            private byte[] _personalization = Array.Empty<byte>();

            internal Builder(Parameters parameters) { _parameters = parameters; }

            /// <summary>
            /// predictionResistant is ignored here. Build likewise ignores its predictionResistant
            /// and additionalInput arguments, and the chosen Parameters never change the generator.
            /// </summary>
            public Builder FromEntropySource(SecureRandom entropySource, bool predictionResistant)
            {
                _entropySource = entropySource;
                return this;
            }

            public Builder SetPersonalizationString(byte[] personalization)
            {
                _personalization = personalization ?? Array.Empty<byte>();
                return this;
            }

            public SecureRandom Build(byte[] nonce, bool predictionResistant, byte[] additionalInput)
            {
                return new HashDrbg(_entropySource ?? new SecureRandom(), nonce, _personalization);
            }
        }

        /// <summary>A SHA-256 generator seeded from the entropy source, nonce and personalization.</summary>
        private sealed class HashDrbg : SecureRandom
        {
            private readonly SecureRandom _entropy;
            private byte[] _state;

            internal HashDrbg(SecureRandom entropy, byte[] nonce, byte[] personalization)
            {
                _entropy = entropy;
                _state = SHA256.HashData(Concat(entropy.GenerateSeed(32), nonce ?? Array.Empty<byte>(), personalization));
            }

            public override void NextBytes(byte[] bytes)
            {
                var offset = 0;
                while (offset < bytes.Length)
                {
                    // Every 32-byte block mixes 16 fresh bytes from the entropy source into the
                    // state. The output is therefore not that of the SP 800-90A Hash_DRBG behind
                    // BouncyCastle's FipsDrbg.Sha256, and its known-answer values will not match.
                    _state = SHA256.HashData(Concat(_state, _entropy.GenerateSeed(16), Array.Empty<byte>()));
                    var block = SHA256.HashData(Concat(new byte[] { 1 }, _state, Array.Empty<byte>()));
                    var n = Math.Min(block.Length, bytes.Length - offset);
                    Buffer.BlockCopy(block, 0, bytes, offset, n);
                    offset += n;
                }
            }

            private static byte[] Concat(byte[] a, byte[] b, byte[] c)
            {
                var r = new byte[a.Length + b.Length + c.Length];
                Buffer.BlockCopy(a, 0, r, 0, a.Length);
                Buffer.BlockCopy(b, 0, r, a.Length, b.Length);
                Buffer.BlockCopy(c, 0, r, a.Length + b.Length, c.Length);
                return r;
            }
        }
    }

    public static class FipsEC
    {
        public static readonly Algorithm Alg = new Algorithm("EC");
        public static readonly AgreementParameters Cdh = new AgreementParameters("CDH");

        public class Algorithm
        {
            internal Algorithm(string name) { Name = name; }
            public string Name { get; }
        }

        public class AgreementParameters
        {
            internal AgreementParameters(string name) { Name = name; }
            public string Name { get; }
        }

        public static class DomainParams
        {
            public static readonly ECCurve P256 = ECCurve.NamedCurves.nistP256;
        }

        public class KeyGenerationParameters
        {
            internal readonly ECCurve Curve;
            internal readonly AgreementParameters Usage;

            public KeyGenerationParameters(ECCurve curve) : this(curve, null) { }

            private KeyGenerationParameters(ECCurve curve, AgreementParameters usage) { Curve = curve; Usage = usage; }

            public KeyGenerationParameters For(AgreementParameters usage) { return new KeyGenerationParameters(Curve, usage); }
        }

        public class KeyPairGenerator
        {
            private readonly KeyGenerationParameters _parameters;

            /// <summary>
            /// The random argument is dropped: keys come from the platform generator inside
            /// ECDiffieHellman.Create, not from the given SecureRandom.
            /// </summary>
            internal KeyPairGenerator(KeyGenerationParameters parameters, SecureRandom random) { _parameters = parameters; }

            public AsymmetricKeyPair<AsymmetricECPublicKey, AsymmetricECPrivateKey> GenerateKeyPair()
            {
                using (var ec = ECDiffieHellman.Create(_parameters.Curve))
                {
                    return new AsymmetricKeyPair<AsymmetricECPublicKey, AsymmetricECPrivateKey>(
                        new AsymmetricECPublicKey(ec.ExportParameters(false)), new AsymmetricECPrivateKey(ec.ExportParameters(true)));
                }
            }
        }

        public class AgreementService
        {
            private readonly AsymmetricECPrivateKey _privateKey;

            internal AgreementService(AsymmetricECPrivateKey privateKey) { _privateKey = privateKey; }

            /// <summary>
            /// The parameters are ignored, so every calculator does the raw cofactor agreement
            /// whatever it is asked for.
            /// </summary>
            public IAgreementCalculator<AsymmetricECPublicKey> CreateAgreementCalculator(AgreementParameters parameters)
            {
                return new AgreementCalculator(_privateKey);
            }
        }

        /// <summary>Cofactor Diffie-Hellman; the cofactor of P-256 is 1, so Z is the raw shared x-coordinate.</summary>
        private sealed class AgreementCalculator : IAgreementCalculator<AsymmetricECPublicKey>
        {
            private readonly AsymmetricECPrivateKey _privateKey;

            internal AgreementCalculator(AsymmetricECPrivateKey privateKey) { _privateKey = privateKey; }

            public byte[] Calculate(AsymmetricECPublicKey otherPublicKey)
            {
                using (var mine = ECDiffieHellman.Create(_privateKey.Parameters))
                using (var other = ECDiffieHellman.Create(otherPublicKey.Parameters))
                    return mine.DeriveRawSecretAgreement(other.PublicKey);
            }
        }
    }
}
