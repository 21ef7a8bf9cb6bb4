/*
 * Holds Azure AD B2C authority settings as static fields and turns the claims of an ID token into
 * a galretiaAppUser. The constructor can swap the sign-in policy, and it rebuilds every authority
 * from the hostname, tenant and policy names, which changes them for all users of the class. The
 * class also decodes base64url text and picks the cached MSAL account that belongs to a given
 * policy.
 */
using System;
using System.Collections.Generic;
using System.Security.Cryptography;
using System.Linq;
using System.Text;
using ctxCore.Models;
using System.IdentityModel.Tokens.Jwt;

namespace nordaTec
{
    public class UserBuilder
    {
        public static string Tenant = "sampletenant.onmicrosoft.example";
        public static string PolicySignUpSignIn = "B2C_1A_signup_signin";
        public static string PolicyEditProfile = "B2C_1A_ProfieEdit";
        public static string PolicyResetPassword = "B2C_1A_PasswordReset";
        public static string AzureADB2CHostname = ctxAPIMappings.ReadSetting("ctxB2CHostname", "identity.sample.example");
        public static string[] Scopes = { "openid " };
        public string ClientID = "YOUR_CLIENT_ID";
        public static string ApiEndpoint = null;

        public static string Authority = "";
        /// <summary>
        /// Static initializers run in declaration order, so these composed values rely on the
        /// hostname, tenant and policies being declared above them. Authority itself stays empty
        /// until a constructor runs.
        /// </summary>
        public static string AuthorityBase = $"https://{AzureADB2CHostname}/tfp/{Tenant}/";
        public static string AuthoritySignInSignUp = AuthorityBase + PolicySignUpSignIn;
        public static string AuthorityEditProfile = AuthorityBase + PolicyEditProfile;
        public static string AuthorityPasswordReset = AuthorityBase + PolicyResetPassword;


        /// <summary>
        /// A non-empty policy replaces the static sign-in policy. For example
        /// UserBuilder("B2C_1A_x") sets Authority and AuthoritySignInSignUp to AuthorityBase +
        /// "B2C_1A_x" for every later caller too.
        /// </summary>
        public UserBuilder(string SiSuPolicy="")
        {
            if (SiSuPolicy != "") PolicySignUpSignIn = SiSuPolicy;
            AuthorityBase = $"https://{AzureADB2CHostname}/tfp/{Tenant}/";
            Authority = AuthorityBase + PolicySignUpSignIn;
            AuthorityEditProfile = AuthorityBase + PolicyEditProfile;
            AuthorityPasswordReset = AuthorityBase + PolicyResetPassword;
            AuthoritySignInSignUp = AuthorityBase + PolicySignUpSignIn;
        }

        public galretiaAppUser BuildUser(string idToken)
        {
            // Only parses the compact token; a malformed string throws out of this method, which
            // has no catch.
            var handler = new JwtSecurityTokenHandler();
            var jsonToken = handler.ReadJwtToken(idToken);
            var claims = jsonToken.Claims;
            galretiaAppUser u = new galretiaAppUser();
            foreach (var t in claims)
            {

                // Each pair of claim types feeds the same field, so whichever of oid or sub, name
                // or displayName, and email or emails comes last wins. A claim that repeats also
                // keeps its last value.
                switch (t.Type)
                {
                    
                    case "oid":
                        u.UserRef = t.Value?.ToString();
                        break;
                    case "sub":
                        u.UserRef = t.Value?.ToString();
                        break;
                    case "displayName":
                        u.DisplayName = t.Value?.ToString();
                        break;
                    case "name":
                        u.DisplayName = t.Value?.ToString();
                        break;
                    case "emails":
                        u.Email = t.Value?.ToString();
                        break;
                    case "email":
                        u.Email = t.Value?.ToString();
                        break;
                    case "given_name":
                        u.FirstName = t.Value?.ToString();
                        break;
                    case "family_name":
                        u.Surname = t.Value?.ToString();
                        break;
                    default:

                        break;

                }
            }
            return u;
        }

        public galretiaAppUser BuildUserFromToken(string idToken)
        {
            return BuildUser(idToken);
        }
        public string Base64UrlDecode(string s)
        {
            s = s.Replace('-', '+').Replace('_', '/');
            // Pads the length to a multiple of four. 'YWI' has length 3, so it gets (4 - 3) % 4 =
            // 1 '=' and decodes to 'ab'; a length already divisible by four gets no padding.
            s = s.PadRight(s.Length + (4 - s.Length % 4) % 4, '=');
            var byteArray = Convert.FromBase64String(s);
            var count = byteArray.Count();
            return Encoding.UTF8.GetString(byteArray, 0, count);
        } // Base64UrlDecode

        /// <summary>
        /// Returns the first account whose first HomeAccountId.Identifier segment ends with the
        /// lower-cased policy, or null if none does. The match is case-sensitive on that
        /// segment.
        /// </summary>
        public Microsoft.Identity.Client.IAccount GetUserByPolicy(IEnumerable<Microsoft.Identity.Client.IAccount> users, string policy)
        {
            try
            {
                foreach (var user in users)
                {
                    // Takes the text before the first dot. For an identifier
                    // 'abc-b2c_1a_signup_signin.tid' that is 'abc-b2c_1a_signup_signin', which
                    // matches the policy 'B2C_1A_signup_signin' once the policy is lower-cased.
                    string userIdentifier = user.HomeAccountId.Identifier.Split('.')[0];

                    if (userIdentifier.EndsWith(policy.ToLower())) return user;
                }
            }
            catch (Exception)
            {

                // A null account list or a null policy throws inside the loop, and the exception
                // is rethrown unchanged.
                throw;
            }
            return null;
        } // GetUserByPolicy
    }
}
