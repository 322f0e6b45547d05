using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Net.Http.Formatting;
using System.Text;
using System.Web.Http;
using System.Web.Http.Results;
using Garvevex.Components.Constants;
using Garvevex.Components.Models;
using Garvevex.Components.Results;
using Garvevex.Components.Web.Constants;
using Microsoft.Extensions.Logging;

namespace Garvevex.Components.Web
{
    /// <summary>
    /// Acts as a base class for web controllers.
    /// </summary>
    public abstract class BaseController : ApiController
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="BaseController"/> class.
        /// </summary>
        /// <param name="logger">The logger.</param>
        protected BaseController(ILogger logger)
        {
            // A null logger is replaced with a default one, so Logger is never null in derived
            // controllers.
            Logger = logger ?? CreateDefaultLogger();
        }

        /// <summary>
        /// Gets the token from the request.
        /// </summary>
        /// <value>The token.</value>
        /// <exception cref="WebException">If the token is empty or otherwise cannot be created.</exception>
        protected SecureToken Token
        {
            get
            {
                // Only the first Authorization value is read. With no request or no header the
                // token is null, which SecureToken.Create treats as empty and fails with
                // EmptyToken.
                string token = Request != null && Request.Headers.Contains(ComponentNames.AuthorizationRequestHeader)
                    ? Request.Headers.GetValues(ComponentNames.AuthorizationRequestHeader).FirstOrDefault()
                    : null;

                // Create strips a leading "Bearer" prefix, so both "Bearer abc" and "abc" yield
                // the token "abc".
                Result<SecureToken> result = SecureToken.Create(token);

                if (result.IsSuccess)
                    return result.Value;

                // The failure is logged with status 400 even though no response is built here. The
                // exception carries only the error, not the details.
                LogFailure(result.Error, result.Details);

                // The header is parsed again on every read of Token. Nothing is cached, so each
                // failing read logs and throws again.
                throw new WebException(result.Error);
            }
        }

        /// <summary>
        /// Gets the logger.
        /// </summary>
        /// <value>The logger.</value>
        protected ILogger Logger { get; }

        /// <summary>
        /// Builds one log entry that starts with the numeric code and its name, e.g. "404
        /// NotFound", followed by the trimmed error and the non-blank trimmed details. Details from
        /// Result.Details arrive as one multi-line string and count as a single entry.
        /// </summary>
        private void LogFailure(HttpStatusCode statusCode, string error, params string[] details)
        {
            StringBuilder builder = new StringBuilder($"{(int)statusCode} {statusCode}");

            if (!string.IsNullOrWhiteSpace(error))
                builder.AppendLine(error.Trim());

            IEnumerable<string> detailLines = details?
                .Select(d => (d ?? string.Empty).Trim())
                .Where(d => d.Length > 0) ?? new List<string>(0);

            foreach (string detail in detailLines)
            {
                builder.AppendLine(detail);
            }

            // Every failure, including 4xx client errors, is logged at Error level.
            Logger.LogError(builder.ToString());
        }

        private void LogFailure(string error, params string[] details)
        {
            LogFailure(HttpStatusCode.BadRequest, error, details);
        }

        private ILogger CreateDefaultLogger()
        {
            // GetType() returns the concrete controller type even while the base constructor runs,
            // so the logger category is the derived controller's assembly name.
            return LoggerFactory.Create(builder => builder
                .AddConsole()
                .AddDebug())
                .CreateLogger(System.Reflection.Assembly.GetAssembly(GetType()).GetName().Name);
        }

        /// <summary>
        /// Returns a failure result.
        /// </summary>
        /// <param name="statusCode">The status code.</param>
        /// <param name="error">The error.</param>
        /// <param name="details">The optional details.</param>
        /// <returns>IHttpActionResult.</returns>
        protected IHttpActionResult Failure(HttpStatusCode statusCode, string error, params string[] details)
        {
            // Details only reach the log. The response body is a Reply holding just the trimmed
            // error.
            LogFailure(statusCode, error, details);
            return CreateStatusCodeResult(statusCode, new Reply(error));
        }

        /// <summary>
        /// Returns a failure result.
        /// </summary>
        /// <param name="statusCode">The status code.</param>
        /// <param name="details">The optional details.</param>
        /// <returns>IHttpActionResult.</returns>
        protected IHttpActionResult Failure(HttpStatusCode statusCode, params string[] details)
        {
            // A null error gives a reply with an empty message.
            return Failure(statusCode, null, details);
        }

        /// <summary>
        /// Returns a "Bad Request (400)" failure result.
        /// </summary>
        /// <param name="error">The error.</param>
        /// <param name="details">The optional details.</param>
        /// <returns>IHttpActionResult.</returns>
        protected IHttpActionResult Failure(string error, params string[] details)
        {
            return Failure(HttpStatusCode.BadRequest, error, details);
        }

        /// <summary>
        /// Returns a "Bad Request (400)" failure result.
        /// </summary>
        /// <param name="details">The optional details.</param>
        /// <returns>IHttpActionResult.</returns>
        protected IHttpActionResult Failure(params string[] details)
        {
            // Binds to Failure(string, params string[]), so the status is 400 and the message is
            // empty.
            return Failure(null, details);
        }

        /// <summary>
        /// Returns a failure result.
        /// </summary>
        /// <param name="statusCode">The status code.</param>
        /// <param name="result">The result to read the error from.</param>
        /// <returns>IHttpActionResult.</returns>
        /// <exception cref="WebException">If the result is a success.</exception>
        protected IHttpActionResult Failure(HttpStatusCode statusCode, Result result)
        {
            // A null result is answered with the given status and an empty message.
            if (result is null)
                return Failure(statusCode);

            // A success result has no error to report, so it is rejected rather than sent with an
            // error status.
            if (result.IsSuccess)
                throw new WebException(WebErrors.InvalidFailureResult);

            return Failure(statusCode, result.Error, result.Details);
        }

        /// <summary>
        /// Returns a "Bad Request (400)" failure result.
        /// </summary>
        /// <param name="result">The result to read the error from.</param>
        /// <returns>IHttpActionResult.</returns>
        /// <exception cref="WebException">If the result is a success.</exception>
        protected IHttpActionResult Failure(Result result)
        {
            return Failure(HttpStatusCode.BadRequest, result);
        }

        /// <summary>
        /// Returns a failure result.
        /// </summary>
        /// <param name="statusCode">The status code.</param>
        /// <param name="result">The result to read the error from.</param>
        /// <returns>IHttpActionResult.</returns>
        /// <exception cref="WebException">If the result is a success.</exception>
        protected IHttpActionResult Failure<T>(HttpStatusCode statusCode, Result<T> result)
        {
            // The cast is needed: without it the call binds to this same overload and recurses.
            return Failure(statusCode, (Result)result);
        }

        /// <summary>
        /// Returns a "Bad Request (400)" failure result.
        /// </summary>
        /// <param name="result">The result to read the error from.</param>
        /// <returns>IHttpActionResult.</returns>
        /// <exception cref="WebException">If the result is a success.</exception>
        protected IHttpActionResult Failure<T>(Result<T> result)
        {
            return Failure(HttpStatusCode.BadRequest, result);
        }

        /// <summary>
        /// Returns a failure result.
        /// </summary>
        /// <param name="result">The result.</param>
        /// <returns>IHttpActionResult.</returns>
        /// <exception cref="WebException">If the result is a success.</exception>
        protected IHttpActionResult Failure(HttpResult result)
        {
            // A null result is answered with 400 and an empty message.
            if (result is null)
                return Failure();

            if (result.IsSuccess)
                throw new WebException(WebErrors.InvalidFailureResult);

            // The result's own status code is used. As a plain Result it binds to
            // Failure(HttpStatusCode, Result).
            return Failure(result.StatusCode, result);
        }

        /// <summary>
        /// Returns a failure result.
        /// </summary>
        /// <param name="result">The result.</param>
        /// <returns>IHttpActionResult.</returns>
        /// <exception cref="WebException">If the result is a success.</exception>
        protected IHttpActionResult Failure<T>(HttpResult<T> result)
        {
            // The cast is needed to reach the non-generic overload. Without it the call recurses
            // into this method.
            return Failure((HttpResult)result);
        }

        /// <summary>
        /// Returns a success result.
        /// </summary>
        /// <param name="statusCode">The status code.</param>
        /// <returns>IHttpActionResult.</returns>
        protected IHttpActionResult Success(HttpStatusCode statusCode)
        {
            // Sends only the status code, with no body.
            return new StatusCodeResult(statusCode, this);
        }

        /// <summary>
        /// Returns a success result.
        /// </summary>
        /// <returns>IHttpActionResult.</returns>
        protected IHttpActionResult Success()
        {
            return Success(HttpStatusCode.OK);
        }

        /// <summary>
        /// Returns a success result.
        /// </summary>
        /// <param name="statusCode">The status code.</param>
        /// <param name="value">The value.</param>
        /// <returns>IHttpActionResult.</returns>
        protected IHttpActionResult Success<T>(HttpStatusCode statusCode, T value)
        {
            return CreateStatusCodeResult(statusCode, value);
        }

        /// <summary>
        /// Returns a success result.
        /// </summary>
        /// <param name="value">The value.</param>
        /// <returns>IHttpActionResult.</returns>
        protected IHttpActionResult Success<T>(T value)
        {
            return Success(HttpStatusCode.OK, value);
        }

        /// <summary>
        /// Returns a success result.
        /// </summary>
        /// <param name="statusCode">The status code.</param>
        /// <param name="result">The result to check for success.</param>
        /// <returns>IHttpActionResult.</returns>
        /// <exception cref="WebException">If the result is a failure.</exception>
        protected IHttpActionResult Success(HttpStatusCode statusCode, Result result)
        {
            // A null result counts as success and gets a response with no body.
            if (result != null && !result.IsSuccess)
                throw new WebException(WebErrors.InvalidSuccessResult);

            return Success(statusCode);
        }

        /// <summary>
        /// Returns a success result.
        /// </summary>
        /// <param name="result">The result to check for success.</param>
        /// <returns>IHttpActionResult.</returns>
        /// <exception cref="WebException">If the result is a failure.</exception>
        protected IHttpActionResult Success(Result result)
        {
            return Success(HttpStatusCode.OK, result);
        }

        /// <summary>
        /// Returns a success result.
        /// </summary>
        /// <param name="statusCode">The status code.</param>
        /// <param name="result">The result to check for success.</param>
        /// <returns>IHttpActionResult.</returns>
        /// <exception cref="WebException">If the result is a failure.</exception>
        protected IHttpActionResult Success<T>(HttpStatusCode statusCode, Result<T> result)
        {
            // A null result gives a response with no body instead of a null value body.
            if (result is null)
                return Success(statusCode);

            if (!result.IsSuccess)
                throw new WebException(WebErrors.InvalidSuccessResult);

            // result.Value is typed T here, so this always binds to the value overload and the
            // value becomes the body.
            return Success(statusCode, result.Value);
        }

        /// <summary>
        /// Returns a success result.
        /// </summary>
        /// <param name="result">The result to check for success.</param>
        /// <returns>IHttpActionResult.</returns>
        /// <exception cref="WebException">If the result is a failure.</exception>
        protected IHttpActionResult Success<T>(Result<T> result)
        {
            return Success(HttpStatusCode.OK, result);
        }

        /// <summary>
        /// Returns a success result.
        /// </summary>
        /// <param name="result">The result.</param>
        /// <returns>IHttpActionResult.</returns>
        protected IHttpActionResult Success(HttpResult result)
        {
            // A null result gives 200. Wrapping in Result.Success() reaches the overload with no
            // body while keeping the result's status code.
            return result is null
                ? Success()
                : Success(result.StatusCode, Result.Success());
        }

        /// <summary>
        /// Returns a success result.
        /// </summary>
        /// <param name="result">The result.</param>
        /// <returns>IHttpActionResult.</returns>
        protected IHttpActionResult Success<T>(HttpResult<T> result)
        {
            // result.Value throws ResultException when the result is a failure, so a failed result
            // cannot be sent as success.
            return result is null
                ? Success()
                : Success(result.StatusCode, Result.Success(result.Value));
        }

        /// <summary>
        /// Formatters are built on every call, so globally configured formatters do not apply to
        /// these responses. The request's Accept header chooses between JSON and XML.
        /// </summary>
        private NegotiatedContentResult<T> CreateStatusCodeResult<T>(HttpStatusCode statusCode, T body)
        {
            return new NegotiatedContentResult<T>(
                statusCode,
                body,
                new DefaultContentNegotiator(),
                Request,
                new List<MediaTypeFormatter>
                {
                    new JsonMediaTypeFormatter
                    {
                        // Property names become camelCase, e.g. Message is written as "message".
                        // Float and double values are written with round-trip precision.
                        SerializerSettings = new Newtonsoft.Json.JsonSerializerSettings
                        {
                            ContractResolver = new Newtonsoft.Json.Serialization.CamelCasePropertyNamesContractResolver(),
                            Converters = new List<Newtonsoft.Json.JsonConverter>
                            {
                                new JsonConverters.FloatingPointConverter()
                            }
                        }
                    },
                    new XmlMediaTypeFormatter()
                });
        }
    }
}
