// Stands in for the Intuit QuickBooks Online .NET SDK (Intuit.Ipp.*): OAuth 2 client, service
// context, data and query services. It is a plain REST client: the OAuth server and the per-realm
// company store are the web stand-in's (stubs/WebApi), reached at the redirect URL's origin and
// at ServiceContext's BaseUrl.Qbo.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Net.Http.Headers;
using System.Text;
using System.Threading.Tasks;
using Intuit.Ipp.Core;
using Intuit.Ipp.Security;
using Newtonsoft.Json;
using Newtonsoft.Json.Converters;
using Newtonsoft.Json.Linq;

namespace Intuit.Ipp.Core
{
    /// <summary>
    /// Every company call goes through Rest.Company, which builds the v3 company URL from
    /// BaseUrl.Qbo, the realm and the minor version, and sends the validator's access token as a
    /// Bearer header. It turns a 401, a Fault or any other failed reply into IdsException, and
    /// DataService and QueryService then read the entity out of the reply under their type's name.
    /// OAuth2Client posts its bodies with Basic client credentials and reports HTTP errors in
    /// TokenResponse.Error rather than throwing.
    /// </summary>
    public enum IntuitServicesType { QBO }

    public class IdsException : Exception
    {
        public IdsException(string message) : base(message) { }
    }

    public class BaseUrl
    {
        public string Qbo { get; set; }
    }

    public class MinorVersion
    {
        public string Qbo { get; set; }
    }

    public class IppConfiguration
    {
        public BaseUrl BaseUrl { get; set; } = new BaseUrl();
        public MinorVersion MinorVersion { get; set; } = new MinorVersion();
    }

    public class ServiceContext
    {
        public ServiceContext(string realmId, IntuitServicesType serviceType, OAuth2RequestValidator requestValidator)
        {
            RealmId = realmId;
            ServiceType = serviceType;
            RequestValidator = requestValidator;
        }
        public string RealmId { get; }
        public IntuitServicesType ServiceType { get; }
        public OAuth2RequestValidator RequestValidator { get; }
        public IppConfiguration IppConfiguration { get; set; } = new IppConfiguration();
        public void UseDataServices() { }
    }

    /// <summary>The HTTP side shared by the services.</summary>
    internal static class Rest
    {
        internal static readonly HttpClient Http = new HttpClient();
        internal static readonly JsonSerializerSettings Json = new JsonSerializerSettings
        {
            NullValueHandling = NullValueHandling.Ignore,
            DateFormatString = "yyyy-MM-dd",
            Converters = { new StringEnumConverter() },
        };

        internal static T Wait<T>(Func<Task<T>> call) => Task.Run(call).GetAwaiter().GetResult();

        /// <summary>Sends a company request; 401 raises "Unauthorized-401", a fault its message.</summary>
        internal static JObject Company(ServiceContext context, HttpMethod method, string path, object body = null) => Wait(async () =>
        {
            var root = context.IppConfiguration.BaseUrl.Qbo;
            // An empty BaseUrl.Qbo fails here, whereas the real SDK falls back to its production
            // host when none is configured.
            if (string.IsNullOrEmpty(root)) throw new IdsException("BaseUrl.Qbo is not set");
            var minor = context.IppConfiguration.MinorVersion.Qbo;
            var url = $"{root.TrimEnd('/')}/v3/company/{Uri.EscapeDataString(context.RealmId ?? "")}/{path}" +
                      (string.IsNullOrEmpty(minor) ? "" : (path.Contains("?") ? "&" : "?") + "minorversion=" + minor);
            var request = new HttpRequestMessage(method, url);
            request.Headers.Authorization = new AuthenticationHeaderValue("Bearer", context.RequestValidator?.AccessToken ?? "");
            request.Headers.Accept.Add(new MediaTypeWithQualityHeaderValue("application/json"));
            if (body != null)
                request.Content = new StringContent(JsonConvert.SerializeObject(body, Json), Encoding.UTF8, "application/json");
            using (var response = await Http.SendAsync(request).ConfigureAwait(false))
            {
                var text = await response.Content.ReadAsStringAsync().ConfigureAwait(false);
                if (response.StatusCode == HttpStatusCode.Unauthorized) throw new IdsException("Unauthorized-401");
                JObject reply = null;
                try { reply = JObject.Parse(text); } catch (JsonException) { }
                var fault = reply?["Fault"]?["Error"]?.FirstOrDefault();
                if (fault != null)
                    throw new IdsException(string.Join(": ", new[] { (string)fault["Message"], (string)fault["Detail"] }.Where(s => !string.IsNullOrEmpty(s))));
                if (!response.IsSuccessStatusCode || reply == null)
                    throw new IdsException($"{(int)response.StatusCode} {response.ReasonPhrase}");
                return reply;
            }
        });

        internal static T Entity<T>(JToken token) => token == null ? default : token.ToObject<T>(JsonSerializer.Create(Json));

        internal static JToken Named(JObject o, string name) =>
            o?.Properties().FirstOrDefault(p => p.Name.Equals(name, StringComparison.OrdinalIgnoreCase))?.Value;
    }
}

namespace Intuit.Ipp.Security
{
    public class OAuth2RequestValidator
    {
        public OAuth2RequestValidator(string accessToken) { AccessToken = accessToken; }
        public string AccessToken { get; set; }
    }
}

namespace Intuit.Ipp.DataService
{
    public class DataService
    {
        readonly ServiceContext context;
        public DataService(ServiceContext serviceContext) { context = serviceContext; }

        /// <summary>Creates the entity in the company and returns it as saved, with its Id.</summary>
        public T Add<T>(T entity) where T : Data.IntuitEntity
        {
            var name = typeof(T).Name;
            var reply = Rest.Company(context, HttpMethod.Post, name.ToLowerInvariant(), entity);
            return Rest.Entity<T>(Rest.Named(reply, name));
        }
    }
}

namespace Intuit.Ipp.QueryFilter
{
    public class QueryService<T> where T : Data.IntuitEntity
    {
        readonly ServiceContext context;
        public QueryService(ServiceContext serviceContext) { context = serviceContext; }

        /// <summary>Runs a select against the company; the rows of T that match.</summary>
        public ReadOnlyCollection<T> ExecuteIdsQuery(string idsQuery)
        {
            var reply = Rest.Company(context, HttpMethod.Get, "query?query=" + Uri.EscapeDataString(idsQuery));
            var rows = Rest.Named(reply["QueryResponse"] as JObject, typeof(T).Name) as JArray;
            return (rows?.Select(Rest.Entity<T>).ToList() ?? new List<T>()).AsReadOnly();
        }
    }
}

namespace Intuit.Ipp.OAuth2PlatformClient
{
    public enum OidcScopes { Accounting, OpenId, Profile }

    public class TokenResponse
    {
        public string AccessToken { get; set; }
        public string RefreshToken { get; set; }
        public long AccessTokenExpiresIn { get; set; }
        public long RefreshTokenExpiresIn { get; set; }
        public string Error { get; set; }
        public string ErrorDescription { get; set; }
        public bool IsError => Error != null;
        public HttpStatusCode HttpStatusCode { get; set; }
    }

    public class TokenRevocationResponse
    {
        public HttpStatusCode HttpStatusCode { get; set; }
        public string Error { get; set; }
        public bool IsError => Error != null;
    }

    public class OAuth2Client
    {
        public OAuth2Client(string clientID, string clientSecret, string redirectURI, string environment)
        {
            ClientID = clientID;
            ClientSecret = clientSecret;
            RedirectURI = redirectURI;
            ApplicationEnvironment = environment;
        }
        public string ClientID { get; }
        public string ClientSecret { get; }
        public string RedirectURI { get; }
        public string ApplicationEnvironment { get; }

        string Root
        {
            get
            {
                // Here the OAuth server is the redirect URL's origin and ApplicationEnvironment is
                // never read, whereas the real client takes its authorization, token and
                // revocation endpoints from Intuit's discovery document for the sandbox or
                // production environment.
                if (Uri.TryCreate(RedirectURI, UriKind.Absolute, out var u)) return u.GetLeftPart(UriPartial.Authority);
                throw new InvalidOperationException("No OAuth server: set a redirect URL");
            }
        }

        static string Scope(OidcScopes s) => s == OidcScopes.Accounting ? "com.intuit.quickbooks.accounting" : s.ToString().ToLowerInvariant();

        /// <summary>The consent page's address; it sends the browser to RedirectURI with code, state and realmId.</summary>
        public string GetAuthorizationURL(List<OidcScopes> scopes, string CSRFToken)
        {
            string q(string v) => Uri.EscapeDataString(v ?? "");
            return $"{Root}/connect/oauth2?client_id={q(ClientID)}&response_type=code" +
                   $"&scope={q(string.Join(" ", (scopes ?? new List<OidcScopes>()).Select(Scope)))}" +
                   $"&redirect_uri={q(RedirectURI)}&state={q(CSRFToken)}";
        }

        public Task<TokenResponse> GetBearerTokenAsync(string code, string realmId = null) =>
            Token(new Dictionary<string, string> { ["grant_type"] = "authorization_code", ["code"] = code ?? "", ["redirect_uri"] = RedirectURI ?? "" });

        public Task<TokenResponse> RefreshTokenAsync(string refreshToken) =>
            Token(new Dictionary<string, string> { ["grant_type"] = "refresh_token", ["refresh_token"] = refreshToken ?? "" });

        public async Task<TokenRevocationResponse> RevokeTokenAsync(string token)
        {
            var body = new StringContent(JsonConvert.SerializeObject(new { token }), Encoding.UTF8, "application/json");
            using (var response = await Send($"{Root}/oauth2/v1/tokens/revoke", body).ConfigureAwait(false))
            {
                var reply = Parse(await response.Content.ReadAsStringAsync().ConfigureAwait(false));
                return new TokenRevocationResponse
                {
                    HttpStatusCode = response.StatusCode,
                    Error = response.IsSuccessStatusCode ? null : (string)reply?["error"] ?? response.ReasonPhrase,
                };
            }
        }

        async Task<TokenResponse> Token(Dictionary<string, string> form)
        {
            using (var response = await Send($"{Root}/oauth2/v1/tokens/bearer", new FormUrlEncodedContent(form)).ConfigureAwait(false))
            {
                var reply = Parse(await response.Content.ReadAsStringAsync().ConfigureAwait(false)) ?? new JObject();
                var result = new TokenResponse { HttpStatusCode = response.StatusCode };
                if (response.IsSuccessStatusCode && reply["access_token"] != null)
                {
                    result.AccessToken = (string)reply["access_token"];
                    result.RefreshToken = (string)reply["refresh_token"];
                    result.AccessTokenExpiresIn = (long?)reply["expires_in"] ?? 0;
                    result.RefreshTokenExpiresIn = (long?)reply["x_refresh_token_expires_in"] ?? 0;
                }
                else
                {
                    result.Error = (string)reply["error"] ?? ((int)response.StatusCode).ToString();
                    result.ErrorDescription = (string)reply["error_description"] ?? response.ReasonPhrase;
                }
                return result;
            }
        }

        Task<HttpResponseMessage> Send(string url, HttpContent body)
        {
            var request = new HttpRequestMessage(HttpMethod.Post, url) { Content = body };
            request.Headers.Authorization = new AuthenticationHeaderValue("Basic",
                Convert.ToBase64String(Encoding.UTF8.GetBytes($"{ClientID}:{ClientSecret}")));
            request.Headers.Accept.Add(new MediaTypeWithQualityHeaderValue("application/json"));
            return Rest.Http.SendAsync(request);
        }

        static JObject Parse(string text)
        {
            try { return JObject.Parse(text); } catch (JsonException) { return null; }
        }
    }
}
