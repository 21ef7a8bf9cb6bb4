/*
 * Gives the Kiota request pipeline used by Graph a fixed bearer token. Every request gets the
 * current OfficeToken, whatever its URI or context, and nothing here ever refreshes that token.
 */
using Microsoft.Kiota.Abstractions.Authentication;
using System;
using System.Collections.Generic;

using System.Threading;
using System.Threading.Tasks;

namespace nordaTec
{   
    public class OfficeTokenProvider : IAccessTokenProvider
    {
        public string OfficeToken { get; set; } = string.Empty;
        public AllowedHostsValidator AllowedHostsValidator { get;  }
        public Task<string> GetAuthorizationTokenAsync(Uri uri,
            Dictionary<string, object>? additionalAuthenticationContext = null,
            CancellationToken cancellationToken = default)
        {
            return Task.FromResult(OfficeToken);
        }
    }
}
