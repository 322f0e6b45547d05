/*
 * Checks the encryption middleware through a live ApiServer. A request carrying a P-256 public key
 * gets OK, a server key header and a body that is not plain JSON. A request without a key gets
 * plain JSON and no server key header.
 */
using System.Net;
using System.Security.Cryptography;
using Xunit;

namespace Evvedor.Service.NextGen.Api.Tests;

public class EncryptionTests
{
    [Fact]
    public async Task IsLicensed_reply_is_encrypted_for_the_callers_EC_key()
    {
        await using var server = new ApiServer(enableEncryption: true);
        using var client = ECDiffieHellman.Create(ECCurve.NamedCurves.nistP256);
        var request = server.Request(HttpMethod.Post, "IsLicensed", """{"featureName":"BMS","featureVersion":"1.0","deviceId":"dev-1"}""");
        // The key is sent as base64 SubjectPublicKeyInfo, the same form in which the reply's
        // NextGenPublicKey header is read back.
        request.Headers.Add("MldaPublicKey", Convert.ToBase64String(client.ExportSubjectPublicKeyInfo()));

        using var response = await server.Client.SendAsync(request);
        var body = await response.Content.ReadAsByteArrayAsync();

        Assert.Equal(HttpStatusCode.OK, response.StatusCode);
        using var serverKey = ECDiffieHellman.Create();
        serverKey.ImportSubjectPublicKeyInfo(Convert.FromBase64String(response.Headers.GetValues("NextGenPublicKey").Single()), out _);
        // A P-256 agreement yields 32 bytes, so this shows the server key is on the caller's
        // curve.
        Assert.Equal(32, client.DeriveRawSecretAgreement(serverKey.PublicKey).Length);
        // A length that is a multiple of 16 fits a cipher with 16-byte blocks, and the missing
        // "licenseStatus" shows the JSON is not sent in the clear.
        Assert.Equal(0, body.Length % 16);
        Assert.DoesNotContain("licenseStatus", System.Text.Encoding.UTF8.GetString(body));
    }

    [Fact]
    public async Task Licenses_reply_without_a_caller_key_is_sent_plain()
    {
        await using var server = new ApiServer(enableEncryption: true);

        using var response = await server.Client.SendAsync(server.Request(HttpMethod.Get, "licenses"));

        Assert.Equal(HttpStatusCode.OK, response.StatusCode);
        Assert.Equal("[]", await response.Content.ReadAsStringAsync());
        Assert.False(response.Headers.Contains("NextGenPublicKey"));
    }
}
