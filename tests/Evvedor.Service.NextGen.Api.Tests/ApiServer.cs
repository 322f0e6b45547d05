/*
 * Hosts the license API in-process for tests. The constructor builds a Kestrel app on loopback
 * port 0, registers the services, the optional encryption middleware, request validation and the
 * controllers, and starts it. Data files go into a new temp folder, which DisposeAsync deletes
 * after stopping the app. Request adds the clientId and headerNs headers and an optional JSON
 * body, and SendAsync sends it and returns the status and body text. Client's base address ends in
 * /sm/api/v1/, so callers pass routes relative to it.
 */
using System.Net;
using System.Text;
using Evvedor.Service.LicenseStore;
using Evvedor.Service.LicenseStore.Impl;
using Evvedor.Service.NextGen.Api.Controllers;
using Evvedor.Service.NextGen.Api.Middlewares;
using Evvedor.Service.NextGen.Api.Services;
using Evvedor.Service.NextGen.Constants.Model;
using Evvedor.Service.RmsLicenseManager;
using Microsoft.AspNetCore.Builder;
using Microsoft.AspNetCore.Hosting;
using Microsoft.AspNetCore.Hosting.Server;
using Microsoft.AspNetCore.Hosting.Server.Features;
using Microsoft.Extensions.DependencyInjection;
using Microsoft.Extensions.Logging;
using SentinelRMSCore;

namespace Evvedor.Service.NextGen.Api.Tests;

/// <summary>
/// The API as Program.cs joins it (services, middlewares, controllers), on 127.0.0.1 and a free
/// port. Program itself stops at its Thales signature check here, so the tests begin behind it.
/// </summary>
public sealed class ApiServer : IAsyncDisposable
{
    /// <summary>
    /// These two header values are sent on every request unless headers is false; each is base64 of
    /// UTF-8 text.
    /// </summary>
    public static readonly string ClientId = Convert.ToBase64String(Encoding.UTF8.GetBytes("mlda-lite"));
    public static readonly string HeaderNs = Convert.ToBase64String(Encoding.UTF8.GetBytes("https://www.vendor.example/swm/softwareactivationmanager"));

    private readonly WebApplication _app;
    public string DataPath { get; }
    public HttpClient Client { get; }

    public ApiServer(bool enableEncryption)
    {
        DataPath = Directory.CreateTempSubdirectory("nextgen").FullName;
        // The "Svc" subfolder is where one test replaces ProxySetting.xml.
        Directory.CreateDirectory(Path.Combine(DataPath, "Svc"));
        // The base URL, port and encryption flag are passed as strings; Kestrel's Listen below
        // chooses the port actually bound.
        var settings = new ApplicationSettings(DataPath, Path.Combine(DataPath, "DeviceId.txt"), Path.Combine(DataPath, "IpAddress.txt"),
            "http://127.0.0.1", "0", enableEncryption.ToString(), false, null);

        var builder = WebApplication.CreateBuilder();
        // Port 0 lets the OS pick a free port, which is read back after start.
        builder.WebHost.UseKestrel(o => o.Listen(IPAddress.Loopback, 0));
        // AddApplicationPart makes the controllers in the API assembly discoverable, because the
        // entry assembly here is the test assembly.
        builder.Services.AddControllers().AddApplicationPart(typeof(LicenseController).Assembly);
        builder.Services.AddApiVersioning(config =>
        {
            config.DefaultApiVersion = new Asp.Versioning.ApiVersion(1, 0);
            config.AssumeDefaultVersionWhenUnspecified = true;
        });
        builder.Logging.ClearProviders();
        // The same settings instance is returned in every scope.
        builder.Services.AddScoped(x => settings);
        builder.Services.AddScoped<IDataAccess>(x => new XmlDataAccess(x.GetService<ApplicationSettings>(), x.GetService<ILoggerFactory>()));
        builder.Services.AddScoped<IProxyDataAccess>(x => new ProxyDataAccess(x.GetService<ILoggerFactory>(), x.GetService<ApplicationSettings>()));
        builder.Services.AddScoped<RMSDKCore, RMSDKCore>();
        builder.Services.AddScoped<RmsLib>(x => new RmsLib(x.GetService<IDataAccess>(), x.GetService<ApplicationSettings>(), x.GetService<ILoggerFactory>()));
        builder.Services.AddScoped<IRmsManager>(x => new RmsManager(x.GetService<RMSDKCore>(), x.GetService<IDataAccess>(), x.GetService<ApplicationSettings>(), x.GetService<ILoggerFactory>()));
        builder.Services.AddScoped<IValidator>(x => new CustomValidator(x.GetService<ApplicationSettings>(), x.GetService<ILoggerFactory>()));
        builder.Services.AddScoped<IRequestValidator>(x => new RequestValidator(x.GetService<IValidator>(), x.GetService<ILoggerFactory>()));
        _app = builder.Build();
        // Middleware added earlier runs first on requests and last on responses, so the encryption
        // step wraps request validation.
        if (enableEncryption)
            _app.UseMiddleware<DHMiddleware>();
        _app.UseMiddleware<RequestValidationMiddleware>();
        _app.MapControllers();
        // Blocks until the server listens, so its address can be read next.
        _app.StartAsync().GetAwaiter().GetResult();

        var address = _app.Services.GetRequiredService<IServer>().Features.Get<IServerAddressesFeature>()!.Addresses.First();
        // The trailing slash makes a route such as "licenses" resolve to .../sm/api/v1/licenses;
        // without it, the "v1" segment would be replaced.
        Client = new HttpClient { BaseAddress = new Uri(address + "/sm/api/v1/") };
    }

    public HttpRequestMessage Request(HttpMethod method, string route, string? json = null, bool headers = true)
    {
        var request = new HttpRequestMessage(method, route);
        if (headers)
        {
            request.Headers.Add("clientId", ClientId);
            request.Headers.Add("headerNs", HeaderNs);
        }
        if (json != null)
            request.Content = new StringContent(json, Encoding.UTF8, "application/json");
        return request;
    }

    public async Task<(HttpStatusCode Status, string Body)> SendAsync(HttpMethod method, string route, string? json = null, bool headers = true)
    {
        // The response is disposed only after its body has been read into a string.
        using var response = await Client.SendAsync(Request(method, route, json, headers));
        return (response.StatusCode, await response.Content.ReadAsStringAsync());
    }

    public async ValueTask DisposeAsync()
    {
        Client.Dispose();
        // The app is stopped and disposed before its data folder is deleted.
        await _app.StopAsync();
        await _app.DisposeAsync();
        Directory.Delete(DataPath, true);
    }
}
