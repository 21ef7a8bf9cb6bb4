using ctxCore.Models;
using Microsoft.Graph;
using Microsoft.Identity.Client;
using Microsoft.Kiota.Abstractions.Authentication;

namespace nordaTec
{
    /// <summary>
    /// Signs the user in to Microsoft 365 (MSAL, work or school account of the tenant) and hands
    /// back a Graph client carrying the token. The cache file keeps the account between runs, so
    /// the window opens only when a silent sign-in fails.
    /// </summary>
    public class OfficeAuthService
    {
        public string Instance { get; set; } = "https://login.microsoftonline.com/";
        private readonly string clientId;
        private readonly string tenant;
        private readonly string[] scopes;
        private readonly string cacheFile;
        private readonly ctxProxy proxy;

        public OfficeAuthService(string clientId, string tenant, string[] scopes, string cacheFile, ctxProxy proxy)
        {
            this.clientId = clientId;
            this.tenant = tenant;
            this.scopes = scopes;
            this.cacheFile = cacheFile;
            this.proxy = proxy;
        }

        public async Task<GraphServiceClient> GetServiceClient()
        {
            var pca = PublicClientApplicationBuilder.Create(clientId).WithHttpClientFactory(new galretiaClientFactory(proxy))
                .WithAuthority(Instance + tenant).WithRedirectUri("http://localhost").Build();
            new TokenCacheHelper(cacheFile).EnableSerialization(pca.UserTokenCache);
            var accounts = await pca.GetAccountsAsync();
            AuthenticationResult ar;
            try
            {
                ar = await pca.AcquireTokenSilent(scopes, accounts.FirstOrDefault()).ExecuteAsync();
            }
            catch (MsalUiRequiredException)
            {
                ar = await pca.AcquireTokenInteractive(scopes).ExecuteAsync();
            }
            if (ar == null) return null;
            var tp = new OfficeTokenProvider { OfficeToken = ar.AccessToken };
            return new GraphServiceClient(new BaseBearerTokenAuthenticationProvider(tp));
        }
    }
}
