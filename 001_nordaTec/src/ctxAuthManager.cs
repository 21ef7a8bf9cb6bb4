/*
 * Handles sign-in for a desktop client against a B2C tenant through MSAL, and then forwards
 * signed-in calls to a connection service. PrepareAuth must run first: it fetches the B2C config,
 * builds the public client application (PCA) behind the app proxy, and ties its token cache to a
 * file. ctxSignIn tries the cached account silently and falls back to the interactive flow. Each
 * successful token result goes through UpdateUserInfo, which stores the ID token, builds AppUser
 * and copies the token into the shared ConService. The remaining public methods refresh
 * ConService, delegate to it, and report failures through ErrorString and the optional ProcessLog
 * instead of throwing.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using Microsoft.Identity.Client;
using System.Net.Http;
using System.Net.Http.Headers;
using ctxCore.Models;
using System.Runtime.CompilerServices;
using Microsoft.Graph;
using Microsoft.Identity.Client.Desktop;
using System.Security.Cryptography;
using System.IdentityModel.Tokens.Jwt;
using System.Security.Claims;
using System.Runtime;
using System.Text.Json;
using nordaTec;
using Newtonsoft.Json;


namespace nordaTec
{
    public class ctxAuthManager
    {
        public string ErrorString { get; set; }
        /// <summary>
        /// Set true only when MSAL reports "authentication_canceled" in one of the interactive
        /// flows. Each interactive flow resets it to false when it starts.
        /// </summary>
        public  bool UserCancelled { get; set; } = false;

        public ctxCore.Models.ctxAppUser AppUser;
        public IPublicClientApplication PCA;
        public UserBuilder UB;
        public ctxProxy AppProxy { get; set; } = null;
        private B2CConfig b2CConfig;
        /// <summary>
        /// Compares AppUser.UserRef, ignoring case, with each id in a fixed '|'-separated list. If
        /// AppUser or UserRef is null, the exception is caught and the result is false, so
        /// signed-out users are never matched.
        /// </summary>
        public bool IsIxrolorStaff()
        {
            try
            {
                var StaffIds = "ed5ce7dc-d8f1-4919-b364-871b242e4dd5|2ca35bbf-710d-4bde-bdf4-db4acf71a536";
                var StaffIDList = StaffIds.Split('|');
                foreach (var s in StaffIDList)
                {
                    if (s.ToLower() == AppUser.UserRef.ToLower())
                    {
                        return true;
                    }
                }

                return false;
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>
        /// Read-only alias of AppToken. After a successful sign-in it holds the ID token, not an
        /// access token.
        /// </summary>
        public string TheUsersToken
        {
            get
            {
                return AppToken;
            }
        }
        /// <summary>
        /// Read-only alias of GoAppToken, returned exactly as it is stored.
        /// </summary>
        public string TheUsersGoToken
        {
            get
            {
                return GoAppToken;
            }
        }

        public string AppToken { get; set; } = "";
        public string AppKey { get; set; } = "";
        public string GoAppToken { get; set; } = "";
        /// <summary>
        /// Sent to the connection service both to fetch the B2C config and as confKey on every
        /// call.
        /// </summary>
        public string ConfKey { get; set; } = "1852533C-0901-4B30-ABC3-EC9B30D47F2C";
        /// <summary>
        /// When true, the service wrappers and GetAccountByPolicy append progress and error text to
        /// ProcessLog. When false, failures are recorded only in ErrorString.
        /// </summary>
        public bool DoProcessLog = false;
        public string ProcessLog = "";
        private GetConnectionsService ConService;
        private string AuthCachePath = "";

        public ctxAuthManager(ctxProxy proxy, string CachePath = "", string fname = "")
        {
            AppProxy = proxy;
            // The cache file name is built by joining the parts with a backslash. For example,
            // CachePath "C:\data" and fname "app" give "C:\data\app.msalcache.bin3", and the empty
            // defaults give "\.msalcache.bin3".
            AuthCachePath = CachePath+"\\"+fname+".msalcache.bin3";
        }

        /// <summary>
        /// The result reports only whether ConService could be set up. If GetB2CConfig returns
        /// null, this still returns true but leaves UB and PCA unset, and later sign-in calls then
        /// fail inside their own catch blocks.
        /// </summary>
        public async Task<bool> PrepareAuth()
        {
            var ans = false;
            ans = SetConService();
            if (ans)
            {
                b2CConfig = await ConService.GetB2CConfig(ConfKey);

                if (b2CConfig != null)
                {
                    // UB must exist before any sign-in, because UpdateUserInfo uses it to turn the
                    // ID token into an AppUser.
                    UB = new UserBuilder(b2CConfig.SignUpSignInPolicyid);
                    UB.ClientID = b2CConfig.ClientId;
                    TokenCacheHelper tc = new TokenCacheHelper(AuthCachePath);
                    // Routes MSAL's HTTP traffic through the same proxy the rest of the app uses.
                    IMsalHttpClientFactory p = new ctxClientFactory(AppProxy);
                    // The redirect URI is built from the client id, so "msal<clientId>://auth"
                    // must match the one registered for that client.
                    PCA = PublicClientApplicationBuilder.Create(UB.ClientID).WithHttpClientFactory(p).WithB2CAuthority(UserBuilder.AuthoritySignInSignUp).WithWindowsEmbeddedBrowserSupport().WithRedirectUri("msal" + UB.ClientID + "://auth").Build(); 
                    // Connects the MSAL user token cache to the file helper, so accounts survive
                    // restarts and TrySilentSignIn can find them.
                    tc.EnableSerialization(((IClientApplicationBase)this.PCA).UserTokenCache);
                }
            }
            return ans;
        }

        /// <summary>
        /// Creates ConService once and, on later calls, overwrites its proxy, token and keys in
        /// place. Every wrapper calls this first so the service always uses the latest AppToken. It
        /// returns false only if setting up the service throws.
        /// </summary>
        private bool SetConService()
        {
            try
            {
                if (ConService == null)
                {
                    ConService = new GetConnectionsService
                    {
                        AppProxy = AppProxy,
                        Token = AppToken,
                        AppKey = AppKey,
                        confKey = ConfKey
                    };
                }
                else
                {
                    ConService.AppProxy = AppProxy;
                    ConService.Token = AppToken;
                    ConService.AppKey = AppKey;
                    ConService.confKey = ConfKey;
                }

                return true;
            }
            catch (Exception e1)
            {
                ErrorString = e1.Message;
                return false;
            }
        }

        /// <summary>
        /// Clears AppUser before the silent attempt, so a null after it reliably means the
        /// interactive sign-in is needed. The result is null if both attempts fail or the user
        /// cancels; check UserCancelled and ErrorString to tell these apart.
        /// </summary>
        public async Task<ctxCore.Models.ctxAppUser> ctxSignIn()
        {
            AppUser = null;
            await TrySilentSignIn();
            if (AppUser == null)
            {
                await SignInSignOut(false);
            }
            return AppUser;
        }

        public async Task<bool> AddUsersGoSession(string ProjectId, string app)
        {
            try
            {
                // Re-syncs the service so the request carries the current token.
                var bok = SetConService();
                if (!bok) return false;
                return await ConService.AddUsersSession(ProjectId, app);
            }
            catch (Exception e1)
            {
                if (DoProcessLog)
                {
                    this.AddToProcessLog(e1.Message);
                }

                ErrorString = e1.Message;
                return false;
            }
        }

        /// <summary>
        /// Sends AppUser.DisplayName as the user identifier. If nobody is signed in, the
        /// DisplayName access throws, and the catch turns that into a null result with ErrorString
        /// set.
        /// </summary>
        public async Task<List<nordaTecion>> GetUsersConnections()
        {
            try
            {
                if (DoProcessLog)
                {
                    this.AddToProcessLog("url " + ctxAPIMappings.AppUrl + " hb: " + AppUser.DisplayName);
                }
                var bok = SetConService();
                if (!bok) return null;
                if (DoProcessLog)
                {
                    this.AddToProcessLog("CreatedCon");
                }
                var cons = await ConService.GetUsersConnections(AppUser.DisplayName);
                if (DoProcessLog)
                {
                    // The service's own ErrorString is logged even when the call succeeds, so the
                    // log can show an empty or stale message.
                    this.AddToProcessLog(ConService.ErrorString);
                    if (cons != null)
                    {
                        this.AddToProcessLog(cons.Count + " cons");
                    }
                    else
                    {
                        this.AddToProcessLog("Null Cons");
                    }
                }
                return cons;
            }
            catch (Exception e1)
            {
                if (DoProcessLog)
                {
                    this.AddToProcessLog(e1.Message);
                }

                ErrorString = e1.Message;
                return null;
            }
        }

        /// <summary>
        /// Follows the same steps as GetUsersConnections, but returns a single ProjectUser. The log
        /// line "1 cons" just means a non-null result.
        /// </summary>
        public async Task<ProjectUser> AddDemoUser(string infoText, string userEmail)
        {
            try
            {
                if (DoProcessLog)
                {
                    this.AddToProcessLog("url " + ctxAPIMappings.AddDemoUserURL + " hb: " + AppUser.DisplayName);
                }
                var bok = SetConService();
                if (!bok) return null;
                if (DoProcessLog)
                {
                    this.AddToProcessLog("CreatedCon");
                }
                var user = await ConService.AddDemoUser(infoText, userEmail);
                if (DoProcessLog)
                {
                    this.AddToProcessLog(ConService.ErrorString);
                    if (user != null)
                    {
                        this.AddToProcessLog("1 cons");
                    }
                    else
                    {
                        this.AddToProcessLog("Null Cons");
                    }
                }
                return user;
            }
            catch (Exception e1)
            {
                if (DoProcessLog)
                {
                    this.AddToProcessLog(e1.Message);
                }

                ErrorString = e1.Message;
                return null;
            }
        }

        /// <summary>
        /// Passes the given ProjectUser straight to the service. AppUser is read only for logging,
        /// and only when DoProcessLog is set.
        /// </summary>
        public async Task<ProjectUser> GetUsersActivationProfile(ProjectUser u)
        {
            try
            {
                if (DoProcessLog)
                {
                    this.AddToProcessLog("url " + ctxAPIMappings.AcivateUserUrl + " hb: " + AppUser.DisplayName);
                }
                var bok = SetConService();
                if (!bok) return null;
                if (DoProcessLog)
                {
                    this.AddToProcessLog("CreatedCon");
                }
                var user = await ConService.GetUsersActivationProfile(u);
                if (DoProcessLog)
                {
                    this.AddToProcessLog(ConService.ErrorString);
                    if (user != null)
                    {
                        this.AddToProcessLog("1 cons");
                    }
                    else
                    {
                        this.AddToProcessLog("Null Cons");
                    }
                }
                return user;
            }
            catch (Exception e1)
            {
                if (DoProcessLog)
                {
                    this.AddToProcessLog(e1.Message);
                }

                ErrorString = e1.Message;
                return null;
            }
        }

        public async Task<List<ProjectUser>> GetUsersProfiles()
        {
            try
            {
                if (DoProcessLog)
                {
                    this.AddToProcessLog("url " + ctxAPIMappings.ctxRequestUserProfilesUrl + " hb: " + AppUser.DisplayName);
                }
                var bok = SetConService();
                if (!bok) return null;
                if (DoProcessLog)
                {
                    this.AddToProcessLog("CreatedCon");
                }
                var cons = await ConService.GetUsersProfiles();
                if (DoProcessLog)
                {
                    this.AddToProcessLog(ConService.ErrorString);
                    if (cons != null)
                    {
                        this.AddToProcessLog(cons.Count + " cons");
                    }
                    else
                    {
                        this.AddToProcessLog("Null Cons");
                    }
                }
                return cons;
            }
            catch (Exception e1)
            {
                if (DoProcessLog)
                {
                    this.AddToProcessLog(e1.Message);
                }

                ErrorString = e1.Message;
                return null;
            }
        }

        public async Task<List<ProjectUser>> GetUsersActivationProfiles()
        {
            try
            {
                if (DoProcessLog)
                {
                    this.AddToProcessLog("url " + ctxAPIMappings.ctxRequestUserActivationProfilesUrl + " hb: " + AppUser.DisplayName);
                }
                var bok = SetConService();
                if (!bok) return null;
                if (DoProcessLog)
                {
                    this.AddToProcessLog("CreatedCon");
                }
                var cons = await ConService.GetUsersActivationProfiles();
                if (DoProcessLog)
                {
                    this.AddToProcessLog(ConService.ErrorString);
                    if (cons != null)
                    {
                        this.AddToProcessLog(cons.Count + " cons");
                    }
                    else
                    {
                        this.AddToProcessLog("Null Cons");
                    }
                }
                return cons;
            }
            catch (Exception e1)
            {
                if (DoProcessLog)
                {
                    this.AddToProcessLog(e1.Message);
                }

                ErrorString = e1.Message;
                return null;
            }
        }

        /// <summary>
        /// Passes the search text together with the signed-in user's DisplayName. A null result
        /// means either a failure here or a null from the service.
        /// </summary>
        public async Task<List<nordaTecion>> GetIxrolorConnections(string srch)
        {
            try
            {
                if (DoProcessLog)
                {
                    this.AddToProcessLog("url " + ctxAPIMappings.AppUrl + " hb: " + AppUser.DisplayName);
                }
                var bok = SetConService();
                if (!bok) return null;
                if (DoProcessLog)
                {
                    this.AddToProcessLog("CreatedCon");
                }
                var cons = await ConService.GetIxrolorConnections(srch, AppUser.DisplayName);
                if (DoProcessLog)
                {
                    this.AddToProcessLog(ConService.ErrorString);
                    if (cons != null)
                    {
                        this.AddToProcessLog(cons.Count + " cons");
                    }
                    else
                    {
                        this.AddToProcessLog("Null Cons");
                    }
                }
                return cons;
            }
            catch (Exception e1)
            {
                if (DoProcessLog)
                {
                    this.AddToProcessLog(e1.Message);
                }

                ErrorString = e1.Message;
                return null;
            }
        }

        /// <summary>
        /// Sends the signed-in user's DisplayName and Email along with the project id. The result
        /// is false if the service cannot be prepared or anything throws.
        /// </summary>
        public async Task<bool> ConfirmIxrolorStaff(string ProjectId)
        {
            try
            {
                var bok = SetConService();
                if (!bok) return false;
                return await ConService.AddIxrolorStaff(ProjectId, AppUser.DisplayName, AppUser.Email);
            }
            catch (Exception e1)
            {
                if (DoProcessLog)
                {
                    this.AddToProcessLog(e1.Message);
                }

                ErrorString = e1.Message;
                return false;
            }
        }

        /// <summary>
        /// Uses the given activation key together with AppUser.DisplayName. If nobody is signed in,
        /// the result is null.
        /// </summary>
        public async Task<List<nordaTecion>> GetUsersConnectionsWithActivation(string Akey)
        {
            try
            {
                var bok = SetConService();
                if (!bok) return null;
                return await ConService.GetUsersConnectionsWithActivation(Akey, AppUser.DisplayName);
            }
            catch (Exception e1)
            {
                if (DoProcessLog)
                {
                    this.AddToProcessLog(e1.Message);
                }

                ErrorString = e1.Message;
                return null;
            }
        }

        /// <summary>
        /// Unlike the other wrappers, this uses the DisplayName passed in rather than AppUser's, so
        /// it can run before anyone has signed in.
        /// </summary>
        public async Task<List<nordaTecion>> GetUserDemoConnection(ctxActivationRequest arQ, string DisplayName)
        {
            try
            {
                var bok = SetConService();
                if (!bok) return null;
                return await ConService.GetDemoActivation(arQ, DisplayName);
            }
            catch (Exception e1)
            {
                if (DoProcessLog)
                {
                    this.AddToProcessLog(e1.Message);
                }

                ErrorString = e1.Message;
                return null;
            }
        }

        /// <summary>
        /// With signOut true, every cached account is removed and AppUser is cleared; no token is
        /// requested. With false, it shows the embedded sign-up/sign-in page, preselecting the
        /// cached account that matches that policy.
        /// </summary>
        public async Task<ctxAppUser> SignInSignOut(bool signOut)
        {
            try
            {
                UserCancelled = false;
                AuthenticationResult ar = null;
                if (signOut)
                {
                    // Removing each account also updates the cache file through the serialization
                    // hook set up in PrepareAuth.
                    var accounts1 = await PCA.GetAccountsAsync();
                    foreach (var account1 in accounts1)
                    {
                        await PCA.RemoveAsync(account1);
                    }
                    AppUser = null;
                    return null;
                }
                var accounts = await PCA.GetAccountsAsync();
                ar = await PCA.AcquireTokenInteractive(UserBuilder.Scopes)
                                  .WithAccount(GetAccountByPolicy(accounts, UserBuilder.PolicySignUpSignIn))
                                  .WithUseEmbeddedWebView(true)
                              .ExecuteAsync();

                // UpdateUserInfo is the only place AppUser and AppToken change after an
                // interactive sign-in.
                if (ar != null) UpdateUserInfo(ar);
                return AppUser;
            }
            catch (Exception ex)
            {
                // A cancel returns null and sets UserCancelled, so callers can leave ErrorString
                // aside.
                if (ex is MsalException msalEx && msalEx.ErrorCode == "authentication_canceled")
                {
                    UserCancelled = true;
                    return null;
                }
                else
                {
                    // When the error message contains this code, the password-reset flow runs
                    // before the error is recorded. AppUser is then returned, and may already be
                    // filled by that flow.
                    if (ex.Message.Contains("AADB2C90118"))
                    {
                        await OnPasswordReset();
                    }
                    ErrorString = ex.Message;
                    return AppUser;
                }
            }
        }

        /// <summary>
        /// Picks the first account whose ObjectId, up to the first '.', ends with the policy name
        /// in lower case. For example, ObjectId "1234-b2c_1_signin" matches the policy
        /// "B2C_1_SignIn". Only the policy is lower-cased, so an ObjectId with an upper-case suffix
        /// never matches. The result is null when nothing matches or on any exception.
        /// </summary>
        private IAccount GetAccountByPolicy(IEnumerable<IAccount> accounts, string policy)
        {
            try
            {
                foreach (var account in accounts)
                {
                    if (account.HomeAccountId.ObjectId.Split('.')[0].EndsWith(policy.ToLower()))
                        return account;
                }

                return null;
            }
            catch (Exception e1)
            {
                if (DoProcessLog)
                {
                    this.AddToProcessLog(e1.Message);
                }

                ErrorString = e1.Message;
                return null;
            }
        }

        public async Task<ctxAppUser> TrySilentSignIn()
        {
            AppUser = null;
            try
            {
                
                var accounts = await PCA.GetAccountsAsync();
                // If the cache holds no accounts, this returns null at once without calling MSAL,
                // and ctxSignIn then goes interactive.
                var userfromCache = accounts.FirstOrDefault();
                if (userfromCache == null) return null;
                // The account passed in is chosen by policy, not the first cached one. Any failure
                // of the silent call lands in the catch, which records the message and returns
                // null so that ctxSignIn falls back to the interactive flow.
                var dd = await PCA.AcquireTokenSilent(UserBuilder.Scopes, GetAccountByPolicy(accounts, UserBuilder.PolicySignUpSignIn))
                     .WithB2CAuthority(UserBuilder.AuthoritySignInSignUp).ExecuteAsync();
                UpdateUserInfo(dd);
                return AppUser;

            }
            catch (Exception e1)
            {
                ErrorString = e1.Message;
                return null;
            }
            
        }

        /// <summary>
        /// Runs the edit-profile policy against its own authority, passing true for authority
        /// validation. All failures, including a cancel, return the AppUser as it was; only a
        /// cancel sets UserCancelled.
        /// </summary>
        public async Task<ctxAppUser> OnEditProfile(object sender, EventArgs e)
        {
            try
            {
                
                UserCancelled = false;
                var accounts = await PCA.GetAccountsAsync();
                var ar = await PCA.AcquireTokenInteractive(UserBuilder.Scopes).
                     WithAccount(GetAccountByPolicy(accounts, UserBuilder.PolicyEditProfile))
                    .WithUseEmbeddedWebView(true).WithPrompt(Prompt.NoPrompt).WithAuthority(UserBuilder.AuthorityEditProfile, true)
                .ExecuteAsync();
                UpdateUserInfo(ar);
                return AppUser;

                
                
            }
            catch (Exception ex)
            {
                if (ex is MsalException msalEx && msalEx.ErrorCode == "authentication_canceled")
                {
                    UserCancelled = true;
                    return AppUser;
                }
                return AppUser;
            }
        }

        /// <summary>
        /// Starts the password-reset policy interactively with no account hint. It is also called
        /// from SignInSignOut's error path. Errors are not written to ErrorString; the AppUser as
        /// it was is returned.
        /// </summary>
        public async Task<ctxAppUser> OnPasswordReset()
        {
            try
            {
                UserCancelled = false;
                var ar = await PCA.AcquireTokenInteractive(UserBuilder.Scopes)
                    .WithPrompt(Prompt.NoPrompt).WithUseEmbeddedWebView(true).WithAuthority(UserBuilder.AuthorityPasswordReset, true)
                .ExecuteAsync();
                UpdateUserInfo(ar);
                return AppUser;
            }
            catch (Exception ex)
            {
                if (ex is MsalException msalEx && msalEx.ErrorCode == "authentication_canceled")
                {
                    UserCancelled = true;
                    return AppUser;
                }
                return AppUser;
            }
        }

        /// <summary>
        /// The ID token is used both as AppToken and as the source of the user's details.
        /// SetConService then pushes the new token into the service. Any exception is swallowed,
        /// which can leave AppToken updated while AppUser stays as it was.
        /// </summary>
        private void UpdateUserInfo(AuthenticationResult ar)
        {
            try
            {
                AppToken  = ar.IdToken;
                AppUser = UB.BuildUserFromToken(ar.IdToken);
                SetConService();
            }
            catch (Exception)
            {

            }
        }

        /// <summary>
        /// Each entry is added after a space, a newline and another space. For example, logging "a"
        /// to an empty log gives " " + NewLine + " a". The log only grows; nothing here clears it.
        /// </summary>
        private void AddToProcessLog(string s)
        {
            this.ProcessLog = this.ProcessLog + " " + Environment.NewLine + " " + s;
        }
    }
}
