using System.Net;
using Evvedor.Service.NextGen.Api.Middlewares;
using Evvedor.Service.NextGen.Api.Services;
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Mvc.Controllers;
using Microsoft.Extensions.Logging.Abstractions;
using Xunit;

namespace Evvedor.Service.NextGen.Api.Tests;

public class RequestValidationTests
{
    [Fact]
    public async Task Licenses_request_from_another_address_passes_with_its_deviceId_header()
    {
        var passed = false;
        var middleware = new RequestValidationMiddleware(_ => { passed = true; return Task.CompletedTask; }, NullLoggerFactory.Instance);
        var context = new DefaultHttpContext();
        context.Request.Method = HttpMethods.Get;
        context.Request.Headers["deviceId"] = "dev-1";
        context.Connection.RemoteIpAddress = IPAddress.Parse("127.0.0.2");
        context.Connection.LocalIpAddress = IPAddress.Loopback;
        // The endpoint's metadata carries the controller and action names, which tell the
        // middleware which action is being called.
        context.SetEndpoint(new Endpoint(null, new EndpointMetadataCollection(new ControllerActionDescriptor { ControllerName = "License", ActionName = "GetAllLicenses" }), "licenses"));

        await middleware.Invoke(context, new DeviceValidator("dev-1"));

        Assert.True(passed);
        // Status 200 is the DefaultHttpContext default, so this shows the middleware set no
        // refusal status.
        Assert.Equal(StatusCodes.Status200OK, context.Response.StatusCode);
    }

    private sealed class DeviceValidator(string deviceId) : IValidator
    {
        public Task<bool> IsValidDeviceId(string id) => Task.FromResult(id == deviceId);
        /// <summary>
        /// Refusing every address leaves the device id as the only way through.
        /// </summary>
        public Task<bool> IsValidIpAddress(string ipAddress) => Task.FromResult(false);
        public bool IsValidHeaders(string clientId, string headerNs) => true;
    }
}
