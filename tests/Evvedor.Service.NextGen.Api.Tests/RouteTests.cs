/*
 * Calls the API routes over HTTP on an unencrypted ApiServer. xUnit creates a class instance per
 * test, so InitializeAsync and DisposeAsync give each test its own server and data folder. The
 * tests cover register, list, feature info and deregister in order. They also check the proxy
 * settings round trip and defaults, the locking code, and refusal without client headers.
 */
using System.Net;
using Xunit;

namespace Evvedor.Service.NextGen.Api.Tests;

public class RouteTests : IAsyncLifetime
{
    /// <summary>
    /// null! until InitializeAsync assigns it before each test.
    /// </summary>
    private ApiServer _server = null!;

    public Task InitializeAsync()
    {
        _server = new ApiServer(enableEncryption: false);
        return Task.CompletedTask;
    }

    public async Task DisposeAsync() => await _server.DisposeAsync();

    /// <summary>
    /// RegisterFeature body, shared by the register test and the refused-request test.
    /// </summary>
    private const string Register = """{"deviceId":"dev-1","featureName":"BMS","featureVersion":"1.0","productDisplayName":"Building Manager","baseProductName":"Suite","baseProductVersion":"1.0","maxCount":0}""";

    [Fact]
    public async Task IsLicensed_answers_false_as_the_licence_runtime_refuses()
    {
        var (status, body) = await _server.SendAsync(HttpMethod.Post, "IsLicensed", """{"featureName":"BMS","featureVersion":"1.0","deviceId":"dev-1"}""");
        Assert.Equal(HttpStatusCode.OK, status);
        Assert.Contains("\"licenseStatus\":false", body);
    }

    [Fact]
    public async Task Licenses_are_empty_without_registered_features()
    {
        var (status, body) = await _server.SendAsync(HttpMethod.Get, "licenses");
        Assert.Equal(HttpStatusCode.OK, status);
        Assert.Equal("[]", body);
    }

    [Fact]
    public async Task GetLockingCode_gives_a_lock_code_without_client_headers()
    {
        // Sent without the clientId and headerNs headers, and still answered with OK.
        var (status, body) = await _server.SendAsync(HttpMethod.Get, "GetLockingCode", headers: false);
        Assert.Equal(HttpStatusCode.OK, status);
        // The lock code is exactly 16 uppercase hex digits.
        Assert.Matches("^[0-9A-F]{16}$", body);
    }

    [Fact]
    public async Task Registered_feature_is_listed_reported_unlicensed_and_deregistered()
    {
        var (status, body) = await _server.SendAsync(HttpMethod.Post, "RegisterFeature", Register);
        // Passing the body as the message shows the server's reply if registration fails.
        Assert.True(status == HttpStatusCode.OK, body);
        // The first feature in an empty store gets id 1.
        Assert.Contains("\"newlyAddedFeatureId\":1", body);

        (_, body) = await _server.SendAsync(HttpMethod.Get, "licenses");
        Assert.Contains("\"featureName\":\"BMS\"", body);
        Assert.Contains("\"status\":\"NotLicensed\"", body);

        (status, body) = await _server.SendAsync(HttpMethod.Post, "GetFeatureInfo", """{"deviceId":"dev-1","features":[{"name":"BMS","version":"1.0"}]}""");
        Assert.Equal(HttpStatusCode.OK, status);
        Assert.Contains("\"status\":\"Failed\"", body);

        (status, body) = await _server.SendAsync(HttpMethod.Post, "DeregisterFeature", """{"deviceId":"dev-1","featureName":"BMS","featureVersion":"1.0","baseProductName":"Suite","baseProductVersion":"1.0"}""");
        Assert.Equal(HttpStatusCode.OK, status);
        (_, body) = await _server.SendAsync(HttpMethod.Get, "licenses");
        // After deregistering, the list is empty again.
        Assert.Equal("[]", body);
    }

    [Fact]
    public async Task Proxy_settings_are_read_back_as_set()
    {
        var (status, _) = await _server.SendAsync(HttpMethod.Put, "proxies", """{"isManual":true,"proxyHostUrl":"127.0.0.1","proxyPortNo":"3128"}""");
        Assert.Equal(HttpStatusCode.OK, status);
        var (_, body) = await _server.SendAsync(HttpMethod.Get, "proxies");
        Assert.Contains("\"proxyHostUrl\":\"127.0.0.1\"", body);
        Assert.Contains("\"proxyPortNo\":\"3128\"", body);
    }

    [Fact]
    public async Task Proxy_settings_of_an_empty_store_are_the_defaults()
    {
        // A zero-byte file replaces the stored proxy settings, and the GET then returns isManual
        // false and port "80".
        File.WriteAllBytes(Path.Combine(_server.DataPath, "Svc", "ProxySetting.xml"), Array.Empty<byte>());
        var (status, body) = await _server.SendAsync(HttpMethod.Get, "proxies");
        Assert.Equal(HttpStatusCode.OK, status);
        Assert.Contains("\"isManual\":false", body);
        Assert.Contains("\"proxyPortNo\":\"80\"", body);
    }

    [Fact]
    public async Task Request_without_client_headers_is_refused()
    {
        var (status, body) = await _server.SendAsync(HttpMethod.Post, "RegisterFeature", Register, headers: false);
        Assert.Equal(HttpStatusCode.Unauthorized, status);
        // The refusal body is exactly "Invalid request header".
        Assert.Equal("Invalid request header", body);
    }
}
