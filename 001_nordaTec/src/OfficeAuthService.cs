using ctxCore.Models;
using Microsoft.Graph;
using Microsoft.Identity.Client;
using Microsoft.Identity.Client.Desktop;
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
        /// <summary>Microsoft Graph's address: the appSettings key "ctxGraphBaseUrl" when the config file has one.</summary>
        public static string GraphBaseUrl { get; set; } = ctxAPIMappings.ReadSetting("ctxGraphBaseUrl", "https://graph.microsoft.com/v1.0");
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
                .WithAuthority(Instance + tenant).WithInstanceDiscovery(false).WithWindowsEmbeddedBrowserSupport().WithRedirectUri("http://localhost").Build();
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
            // Through the project's own client: Graph's default handler on .NET Framework (WinHTTP) is not there under Mono.
            return new GraphServiceClient(new galretiaClientFactory(proxy).GetHttpClient(), new BaseBearerTokenAuthenticationProvider(tp), GraphBaseUrl);
        }
    }
}
