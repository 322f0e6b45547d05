using SolreTra.Tools.Packaging.Bundles;
using System;

namespace SolreTra.Tools.Packaging
{
    /// <summary>
    /// Represents a source that can be checked to find out whether security checks are enabled.
    /// </summary>
    public class SecurityEnablementSource : ISecurityEnablementSource
    {
        /// <summary>
        /// If this value is set to false, signatures on any certificates and packages will not be verified.
        /// </summary>
        public bool VerificationEnabled { get; private set; } = true;

        /// <summary>
        /// Disables signature verification. This will persist until the returned SecurityEnablementToken is disposed.
        /// </summary>
        /// <returns>A SecurityEnablementToken. This token must be disposed in order to re-enable Security Checks.</returns>
        public SecurityEnablementToken Disable()
        {
            // The flag is cleared as soon as the token is created and set back only when it is
            // disposed; overlapping tokens are not counted, so the first one disposed re-enables
            // checks for all of them.
            return new SecurityEnablementToken(
                () => this.VerificationEnabled = false,
                () => this.VerificationEnabled = true);
        }
    }

    /// <summary>
    /// Represents a token that can be used to **enable** security checks.
    /// </summary>
    public class SecurityEnablementToken : IDisposable
    {
        private Action callback;
        private bool disposed;

        /// <summary>
        /// Constructs a new SecurityEnablementToken.
        /// </summary>
        /// <param name="initializer">An initializer to run as soon as this token is constructed.</param>
        /// <param name="callback">A callback to run when this token is disposed.</param>
        public SecurityEnablementToken(Action initializer, Action callback)
        {
            // The initializer runs before the callback is stored, so if it throws no token exists
            // to undo it.
            initializer();
            this.callback = callback;
        }

        /// <summary>
        /// Disposes of this token.
        /// </summary>
        public void Dispose()
        {
            // We are **enabling** security checks because we are **returning**
            if (!disposed)
            {
                // The flag is set before the callback runs, so repeated Dispose calls run the
                // callback at most once, even if it throws.
                disposed = true;
                callback();
            }
        }
    }
}
