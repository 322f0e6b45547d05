/*
 * Starts the NextGen licensing REST API, optionally as a Windows service. ApplicationSettings is
 * read from appsettings.json, either as plain keys or as one encrypted value decrypted with a
 * registry-held key. Kestrel is then set up on loopback at the configured port, the licensing
 * services are registered as scoped dependencies and the middleware pipeline is built. After the
 * server starts, the signatures of three native libraries are checked and the application stops if
 * that check fails. A startup exception is logged and rethrown, and NLog is flushed on exit.
 */
using Asp.Versioning;
using Microsoft.AspNetCore.Builder;
using Microsoft.AspNetCore.HttpOverrides;
using Microsoft.AspNetCore.Server.Kestrel.Core;
using Microsoft.Extensions.Hosting.WindowsServices;
using NLog.Web;
using Evvedor.Service.LicenseStore;
using Evvedor.Service.LicenseStore.Impl;
using Evvedor.Service.NextGen.Api;
using Evvedor.Service.NextGen.Api.Middlewares;
using Evvedor.Service.NextGen.Api.Services;
using Evvedor.Service.NextGen.Constants.Model;
using Evvedor.Service.RmsLicenseManager;
using System.Security.Cryptography.X509Certificates;
using System.Security.Cryptography;
using NLog;
using SentinelRMSCore;
using Newtonsoft.Json;

var logger = LogManager.Setup().LoadConfigurationFromAppSettings().GetCurrentClassLogger();
logger.Debug("Init main");

try
{
    // Under the service control manager the working directory is not the install folder, so the
    // content root is pinned to the base directory; otherwise the default is kept.
    var options = new WebApplicationOptions()
    {
        Args = args,
        ContentRootPath = WindowsServiceHelpers.IsWindowsService() ? AppContext.BaseDirectory : default
    };
    var di = new DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory);
    ArgumentNullException.ThrowIfNull(di.Parent, "Evvedor.Service.LicenseService path not found");
    IConfigurationRoot configuration = new ConfigurationBuilder().AddJsonFile("appsettings.json", optional: true, reloadOnChange: true).Build();

    logger.Info("Init configuration");
    ApplicationSettings configurationDetails = null;
    // A section with child keys has a null value, so plain settings take this branch; a non-empty
    // value means the whole section is one encrypted string.
    if (string.IsNullOrEmpty(configuration["ApplicationSettings"]))
    {
        configurationDetails = new ApplicationSettings(configuration["ApplicationSettings:DataBaseFilePath"], configuration["ApplicationSettings:DeviceIdFilePath"],
        configuration["ApplicationSettings:IpAddressFilePath"], configuration["ApplicationSettings:BaseUrl"],
        configuration["ApplicationSettings:Port"], configuration["ApplicationSettings:EnableEncryption"],
        Convert.ToBoolean(configuration["ApplicationSettings:IsRmsTraceLogEnabled"]), configuration["ApplicationSettings:RmsLogSource"]);
    }
    else
    {
        // The encrypted string itself is passed as the prefix, so it matches its own value; after
        // Decrypt, that value is parsed as ApplicationSettings JSON.
        configuration = configuration.Decrypt(EncryptionHelper.ReadSMKeyfromRegistry(), configuration["ApplicationSettings"].ToString());
        configurationDetails =
            JsonConvert.DeserializeObject<ApplicationSettings>(configuration.GetSection("ApplicationSettings").Value);
    }
    

    var _port = configurationDetails?.Port;
    var baseurl = configurationDetails?.BaseUrl;
    // A missing EnableEncryption defaults to true; any text other than true or false (in any case)
    // makes bool.Parse throw.
    var enableEncryption = bool.Parse(configurationDetails?.EnableEncryption ?? "true");
    ArgumentException.ThrowIfNullOrEmpty(_port, nameof(_port));
    ArgumentException.ThrowIfNullOrEmpty(baseurl, "_baseUrl");
    List<string> urls = new List<string>();
    urls.Add(baseurl + ":" + _port);
    
    var cert = CertificateProvider.GetSelfSignedCertificate("localhost", "Certificate for NextGen Licensing Service");

    var builder = WebApplication.CreateBuilder(options);
        builder.WebHost.UseKestrel(options =>
        {
            options.AddServerHeader = false;
            // int.Parse throws on a non-numeric port, and ListenLocalhost binds only loopback
            // addresses.
            options.ListenLocalhost(int.Parse(_port!), listenOptions =>
            {
                listenOptions.Protocols = HttpProtocols.Http1AndHttp2;
            });
        }).UseConfiguration(configuration).UseUrls(urls.ToArray());

    builder.Host.UseWindowsService();

    builder.Services.AddControllers();
    builder.Services.AddApiVersioning(config =>
    {
        config.DefaultApiVersion = new ApiVersion(1, 0);
        config.AssumeDefaultVersionWhenUnspecified = true;
        config.ReportApiVersions = true;
    });
    builder.Logging.ClearProviders();
    builder.Host.UseNLog();

    // The factory returns the single object built above, so every scope shares the same settings
    // instance.
    builder.Services.AddScoped(x => configurationDetails);
    builder.Services.AddScoped<IDataAccess>(x => new XmlDataAccess(x.GetService<ApplicationSettings>(), x.GetService<ILoggerFactory>()));
    builder.Services.AddScoped<IProxyDataAccess>(x => new ProxyDataAccess(x.GetService<ILoggerFactory>(), x.GetService<ApplicationSettings>()));
    builder.Services.AddScoped<RMSDKCore, RMSDKCore>();
    builder.Services.AddScoped<RmsLib>(x => new RmsLib(x.GetService<IDataAccess>(), x.GetService<ApplicationSettings>(), x.GetService<ILoggerFactory>()));
    builder.Services.AddScoped<IRmsManager>(x => new RmsManager(x.GetService<RMSDKCore>(), x.GetService<IDataAccess>(), x.GetService<ApplicationSettings>(), x.GetService<ILoggerFactory>()));
    builder.Services.AddScoped<IValidator>(x => new CustomValidator(x.GetService<ApplicationSettings>(), x.GetService<ILoggerFactory>()));
    builder.Services.AddScoped<IRequestValidator>(x => new RequestValidator(x.GetService<IValidator>(), x.GetService<ILoggerFactory>()));
    var app = builder.Build();
    // Placed first so that later middleware and controllers see the client address and scheme
    // taken from X-Forwarded-For and X-Forwarded-Proto.
    app.UseForwardedHeaders(new ForwardedHeadersOptions
    {
        ForwardedHeaders = ForwardedHeaders.XForwardedFor | ForwardedHeaders.XForwardedProto
    });
    // When enabled, DHMiddleware sits ahead of RequestValidationMiddleware in the pipeline.
    if (enableEncryption)
    {
        app.UseMiddleware<DHMiddleware>();
    }
    app.UseMiddleware<RequestValidationMiddleware>();
    app.UseAuthorization();
    app.MapControllers();
    logger.Debug(string.Concat("NextGen RestApi hosted urls = '", string.Join(", ", urls), "'"));
    // The library check runs only once the server has started, and a failure requests a graceful
    // stop instead of throwing.
    app.Lifetime.ApplicationStarted.Register(() =>
    {
        //Validate the thales library thumb print and digital signature information
        if (!ThalesValidatorNextGen.ValidateThalesLibraries(configurationDetails?.DataBaseFilePath))
        {
            logger.Error("Next Gen License Service", "Thales assembly validation failed.");
            app.Lifetime.StopApplication();
        }
    });
    app.Run();
}
catch (Exception exception)
{
   logger.Error(exception, "Stopped NextGen RestApi because of exception");
   // Rethrowing after logging lets the failure reach the host or service manager, while the
   // finally block still flushes NLog.
   throw;
}
finally
{
    logger.Info("Shutting down logger");
    LogManager.Shutdown();
}
