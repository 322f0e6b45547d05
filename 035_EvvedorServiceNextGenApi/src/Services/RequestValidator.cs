/*
 * Checks incoming request models before they are processed. Each public method rejects a null
 * model, then passes every field to ValidateParamLength with a flag saying whether the field is
 * mandatory. The first failing field throws InvalidInputException, so later fields are not
 * checked, and a method that returns normally means the request passed.
 */
using Microsoft.Extensions.Logging;
using Evvedor.Service.NextGen.Api.Models;
using Evvedor.Service.NextGen.Constants.Exceptions;
using Evvedor.Service.Constants.Model;
using Evvedor.Service.NextGen.RmsLicenseManager.Models;

namespace Evvedor.Service.NextGen.Api.Services
{
    public class RequestValidator : IRequestValidator
    {
        /// <summary>
        /// The IValidator passed in is stored here, and the constructor rejects null.
        /// </summary>
        public IValidator _requestValidator;
        private readonly ILogger<RequestValidator> _log;

        public RequestValidator(IValidator requestValidator, ILoggerFactory loggerFactory)
        {
            ArgumentNullException.ThrowIfNull(requestValidator, nameof(IValidator));
            _requestValidator = requestValidator;
            _log = loggerFactory?.CreateLogger<RequestValidator>();
        }

        public async Task ValidateRegisterFeatureRequest(string clientId, string headerNs, FeatureRegisterRequest request)
        {
            if (request is null)
            {
                _log?.LogInformation("FeatureRegisterRequest model is Empty.");
                throw new InvalidInputException("Empty Request");
            }

            // Fields are checked in this order, so with both the product name and the feature name
            // missing, the error names BaseProductName.
            ValidateParamLength("BaseProductName", request.BaseProductName, true);
            ValidateParamLength("BaseProductVersion", request.BaseProductVersion, true);

            ValidateParamLength("FeatureName", request.FeatureName, true);
            ValidateParamLength("FeatureVersion", request.FeatureVersion, true);

            // These optional fields may be empty, but when they are present their length is still
            // checked.
            ValidateParamLength("ProductDisplayName", request.ProductDisplayName, false);
            // GraceLicense is checked under the key featureLicense, so it gets the 700-character
            // limit, and that name appears in the error message.
            ValidateParamLength("featureLicense", request.GraceLicense, false);

            _log?.LogInformation("FeatureRegisterRequest is valid.");
        }

        public async Task ValidateUnregisterFeatureRequest(string clientId, string headerNs, FeatureUnregisterRequest request)
        {
            if (request is null)
            {
                _log?.LogInformation("FeatureUnregisterRequest model is Empty.");
                throw new InvalidInputException("Empty Request");
            }

            ValidateParamLength("BaseProductName", request.BaseProductName, true);
            ValidateParamLength("BaseProductVersion", request.BaseProductVersion, true);

            ValidateParamLength("FeatureName", request.FeatureName, true);
            ValidateParamLength("FeatureVersion", request.FeatureVersion, true);

            _log?.LogInformation("FeatureUnregisterRequest is valid.");
        }

        public async Task ValidateGetFeatureInfoRequest(string clientId, string headerNs, GetFeatureInfoRequest request)
        {
            // A null model, a null list or an empty list of features are all rejected the same
            // way.
            if (request is null || request.Features is null || !request.Features.Any())
            {
                _log?.LogInformation("GetFeatureInfoRequest model is Empty.");
                throw new InvalidInputException("Empty Request");
            }

            foreach (var f in request.Features)
            {
                // A null entry in the list gives null for both values, so it fails as a missing
                // mandatory FeatureName.
                ValidateParamLength("FeatureName", f?.Name, true);
                ValidateParamLength("FeatureVersion", f?.Version, true);
            }

            _log?.LogInformation("GetFeatureInfoRequest is valid.");
        }

        public async Task ValidateUpdateProxyDetailsRequest(string clientId, string headerNs, ProxySettingDetails request)
        {
            if (request is null)
            {
                _log?.LogWarning("ProxySettingDetails model is Empty.");
                throw new InvalidInputException("Invalid ProxySettingRequest");
            }

            // Port and host are required only when IsManual is true; otherwise they may be empty,
            // but a non-empty value must still be at most 255 characters.
            ValidateParamLength("ProxyPortNo", request!.ProxyPortNo, request.IsManual);
            ValidateParamLength("ProxyHostUrl", request.ProxyHostUrl, request.IsManual);

            _log?.LogInformation("ProxySettingDetails is valid.");
        }

        private static void ValidateParamLength(string paramName, string? paramValue, bool isMandatory)
        {
            // Null, empty and whitespace-only values all count as missing.
            if (string.IsNullOrWhiteSpace(paramValue))
            {
                if (isMandatory)
                {
                    throw new InvalidInputException($"Value cannot be null. Parameter name: {paramName}");
                }

                return;
            }

            int allowedMaxLength = 0;
            bool invalidLength = false;

            // Lengths are measured after trimming, so "  abc  " counts as 3. A name with no case
            // here keeps invalidLength false, so only its presence is checked.
            switch (paramName)
            {
                case "FeatureName":
                    // For example, a FeatureName of 25 characters after trimming fails with "Input
                    // parameter for FeatureName exceeds maximum characters (24)."
                    allowedMaxLength = 24;
                    invalidLength = paramValue!.Trim().Length > allowedMaxLength;
                    break;

                case "FeatureVersion":
                    allowedMaxLength = 11;
                    invalidLength = paramValue!.Trim().Length > allowedMaxLength;
                    break;

                case "BaseProductName":
                    allowedMaxLength = 40;
                    invalidLength = paramValue!.Trim().Length > allowedMaxLength;
                    break;

                case "BaseProductVersion":
                    allowedMaxLength = 30;
                    invalidLength = paramValue!.Trim().Length > allowedMaxLength;
                    break;

                case "ProductDisplayName":
                    allowedMaxLength = 40;
                    invalidLength = paramValue!.Trim().Length > allowedMaxLength;
                    break;

                case "featureLicense":
                    allowedMaxLength = 700;
                    invalidLength = paramValue!.Trim().Length > allowedMaxLength;
                    break;

                case "PermissionTicket":
                    allowedMaxLength = 15000;
                    invalidLength = paramValue!.Trim().Length > allowedMaxLength;
                    break;

                case "ActivationId":
                    allowedMaxLength = 36;
                    invalidLength = paramValue!.Trim().Length > allowedMaxLength;
                    break;

                case "ProxyPortNo":
                case "ProxyHostUrl":
                case "UserName":
                    allowedMaxLength = 255;
                    invalidLength = paramValue!.Trim().Length > allowedMaxLength;
                    break;

                case "Password":
                    allowedMaxLength = 255;
                    invalidLength = paramValue!.Length > 500;
                    break;

                case "MachineTag":
                    allowedMaxLength = 300;
                    invalidLength = paramValue!.Trim().Length > allowedMaxLength;
                    break;
            }

            if (invalidLength)
            {
                RaiseError(paramName, allowedMaxLength);
            }
        }

        /// <summary>
        /// This always throws, so the check that calls it ends with this error.
        /// </summary>
        private static void RaiseError(string paramName, int allowedMaxLength)
        {
            throw new InvalidInputException($"Input parameter for {paramName} exceeds maximum characters ({allowedMaxLength}).");
        }
    }
}
