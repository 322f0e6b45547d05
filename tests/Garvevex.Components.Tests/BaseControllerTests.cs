/*
 * Checks two behaviours of the shared Web API base controller through a small subclass. Failure
 * must answer with a negotiated Reply that carries the given status and message even though no
 * logger was passed. Token must read the Authorization header, drop the Bearer prefix, and throw
 * when the header is absent.
 */
using System.Net;
using System.Net.Http;
using System.Web.Http;
using System.Web.Http.Results;
using Garvevex.Components.Models;
using Garvevex.Components.Web;
using Xunit;

public class BaseControllerTests
{
    // A controller made without a logger, as a derived controller may be.
    class TestController : BaseController
    {
        /// <summary>
        /// Request is set by hand because no Web API pipeline creates one here, and the token test
        /// adds its Authorization header to it.
        /// </summary>
        public TestController() : base(null) { Request = new HttpRequestMessage(); Configuration = new HttpConfiguration(); }
        public IHttpActionResult Fail(string error) => Failure(HttpStatusCode.NotFound, error, "detail");
        public SecureToken ReadToken() => Token;
    }

    [Fact]
    public void FailureWithoutALoggerAnswersWithTheErrorReply()
    {
        var result = (NegotiatedContentResult<Reply>)new TestController().Fail("No such item");
        Assert.Equal(HttpStatusCode.NotFound, result.StatusCode);
        Assert.Equal("No such item", result.Content.Message);
    }

    [Fact]
    public void TokenStripsBearerAndAMissingOneIsRefused()
    {
        var controller = new TestController();
        Assert.ThrowsAny<System.Exception>(() => controller.ReadToken());
        controller.Request.Headers.Add("Authorization", "Bearer abc");
        Assert.Equal("abc", controller.ReadToken().Value);
    }
}
