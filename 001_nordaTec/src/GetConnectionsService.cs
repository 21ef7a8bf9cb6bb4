/*
 * Wraps one lazily created HttpClient and uses it to call a set of web endpoints whose addresses
 * come from ctxAPIMappings. The calls fetch configuration, register and list project users and
 * connections, update project and profile data, and forward SQL and stored-procedure requests. The
 * client, Token, AppKey and ErrorString live on the instance and are shared by all calls. AppProxy
 * must therefore be set before the first call that creates the client, because it is read only
 * then. Each request method concatenates its URL, sends a GET or POST with an optional JSON body,
 * and reads a successful reply with case-insensitive System.Text.Json, or with Newtonsoft.Json in
 * the SQL and procedure regions. No public method lets an exception escape; failures come back as
 * sentinel returns (null, "", false, "Error", -1 or -2) plus text in ErrorString, which some
 * methods overwrite and others append to.
 */
using ctxCore.Models;
using Microsoft.Identity.Client;
using System.Net.Http.Headers;
using System.Text.Json;
using System.Collections.Generic;
using System.Net.Http;
using Newtonsoft.Json;
using System.Data;
using System.Net;
using JsonSerializer = System.Text.Json.JsonSerializer;

namespace nordaTec
{
    public class GetConnectionsService
    {

        /// <summary>
        /// The single HttpClient behind every request in this class. It stays null until
        /// BuildPostClient or AddTokenToClient first creates it through ctxClientFactory, and is
        /// reused from then on, so anything set in its default headers goes out with every later
        /// request.
        /// </summary>
        HttpClient? client;
     
        /// <summary>
        /// Setting Token only records the value. The client's default Authorization header changes
        /// on the next call that runs BuildPostClient, which compares this value with the header's
        /// current parameter.
        /// </summary>
        public string Token { get; set; } = "";

        /// <summary>
        /// Holds failure text. Many methods overwrite it and several append to it with a space
        /// separator. Only UpdateUserGeneralProfile, UpdateUserAppProfile and DeleteProjectUser
        /// clear it before working, so after a failed call it may still hold text from earlier
        /// calls.
        /// </summary>
        public string ErrorString { get; set; } = "";

        /// <summary>
        /// Sent as the AppKey query parameter by the configuration, profile, user-list and SQL
        /// calls. It is concatenated into the URL without escaping.
        /// </summary>
        public string AppKey { get; set; } = "";

        public string confKey { get; set; } = "";

        /// <summary>
        /// Passed to ctxClientFactory only when the client is first created. Changing it after that
        /// has no effect on the client already built.
        /// </summary>
        public ctxProxy AppProxy { get; set; } = null;

        /// <summary>
        /// Becomes true once a bearer header has been set on the client and is never reset to
        /// false. BuildPostClient combines it with a comparison of the header value to decide
        /// whether Token must be applied again.
        /// </summary>
        bool addedToken = false; 

        HttpRequestMessage BuildGetMessage(string controllermethod)
        {
            var message = new HttpRequestMessage(HttpMethod.Get, new Uri(controllermethod));
            message.Headers.Authorization=new AuthenticationHeaderValue("Bearer", Token);
            return message;
        }

        /// <summary>
        /// Turns any value into one escaped query component: null becomes "", and anything else
        /// goes through ToString and then Uri.EscapeDataString. For example "a b&amp;c" becomes
        /// "a%20b%26c", so the value cannot start a new parameter or end the query.
        /// </summary>
        static string Esc(object? v)
        {
            return Uri.EscapeDataString(v?.ToString() ?? "");
        }

        /// <summary>
        /// BuildPostClient calls this again when Token no longer matches the client's default
        /// header, so a new Token is applied on the next call. BuildGetMessage also reads Token
        /// on every call.
        /// </summary>
        bool AddTokenToClient()
        {
            
            try
            {
                // The client is created here as well, so a direct call does not depend on
                // BuildPostClient having run first.
                if (client == null)
                {
                    ctxClientFactory cI = new ctxClientFactory(AppProxy);
                    client=cI.GetHttpClient();
                }
                // With an empty Token no header is set and addedToken keeps its old value, yet the
                // method still returns true.
                if (!string.IsNullOrEmpty(Token))
                {
                    // Assigning the default header once covers all later requests, because every
                    // method here sends through this client rather than building its own request
                    // messages.
                    client.DefaultRequestHeaders.Authorization = new AuthenticationHeaderValue("Bearer", Token);
                    addedToken=true;
                }
                return true;
            }
            catch (Exception ex)
            {
                // Any exception, including one thrown by the factory, is reduced to its message.
                // BuildPostClient does not look at this return value, so the failure is visible
                // only in ErrorString.
                ErrorString=ex.Message;
                return false;
            }

        }
        /// <summary>
        /// Every public call runs this first. The first time, it creates the client through
        /// ctxClientFactory with AppProxy and attaches the token if there is one. Later it attaches
        /// the token if none was attached before or if Token has changed. A client created while Token was empty gets
        /// the header on a later call once Token is filled.
        /// </summary>
        bool BuildPostClient()
        {
            
            try
            {
                // First use: the client is created and Token is attached right away if it is
                // already filled.
                if (client == null)
                {
                    ctxClientFactory cI = new ctxClientFactory(AppProxy);
                    client = cI.GetHttpClient();
                    if (!string.IsNullOrEmpty(Token))
                    {
                        client.DefaultRequestHeaders.Authorization = new AuthenticationHeaderValue("Bearer", Token);
                        addedToken=true;
                    }
                }
                else if (( !string.IsNullOrEmpty(Token))&& (addedToken==false || client.DefaultRequestHeaders.Authorization?.Parameter != Token))
                {
                    // Reached when the client exists, Token is filled, and either no header was
                    // ever attached or the header holds a different value. Example: the client was
                    // built while Token was "", so addedToken is false; setting Token to "abc"
                    // attaches it here. If Token later becomes "xyz", the header parameter "abc"
                    // differs and the header is set again. Setting Token back to "" leaves the
                    // last header in place.
                    AddTokenToClient();
                }
                // True only means that no exception was thrown. It does not mean a token is
                // attached, since an empty Token still ends here.
                return true;
            }
            catch (Exception ex)
            {
                // Callers that check the return stop before sending anything, and ErrorString then
                // holds this exception's message.
                ErrorString=ex.Message;
                return false;
            }


        }

        public HttpClient? GetAppClient()
        {
            try

            {
                // Makes sure the shared client exists and carries the current Token before handing
                // it out.
                if (BuildPostClient()==false)
                {
                    return null;
                }
            
                // This is the same instance the service itself sends through, so default headers a
                // caller adds to it also go out on this service's own requests.
                return client;
            }
            catch (Exception ex)
            {
                ErrorString=ex.Message;
                return null;
            }

        }

        /// <summary>
        /// The confKey parameter shadows the confKey property of the same name, so the argument,
        /// not the property, goes into the query.
        /// </summary>
        public async Task<ctxCore.Models.B2CConfig> GetB2CConfig(string confKey )
        {
            try
            {
                // The return of BuildPostClient is not checked here. If the client could not be
                // created it is still null, the GetAsync below throws, and the catch returns null
                // with ErrorString overwritten by that exception's message.
                BuildPostClient();

                ctxCore.Models.B2CConfig conf = null;
                // confKey and AppKey are joined into the query without URL escaping, so a value
                // containing '&', '#' or spaces changes the query the server receives. The same
                // applies to other URLs in this class built by concatenation without escaping.
                var path = ctxAPIMappings.GetB2CConfigURL + "?ConfKey=" + confKey + "&AppKey="+AppKey;
                var response = await client.GetAsync(path);
                if (response.IsSuccessStatusCode)
                {
                    var jsn = await response.Content.ReadAsStringAsync();
                    // Case-insensitive matching lets JSON property names bind to model properties
                    // that differ only in letter case.
                    var options = new JsonSerializerOptions()
                {
                    PropertyNameCaseInsensitive = true,
                };
                // A body of "null" yields a null config with no ErrorString set. An empty or
                // malformed body throws JsonException, which ends in the catch and returns null.
                conf = JsonSerializer.Deserialize<ctxCore.Models.B2CConfig>(jsn, options);
                }
                else
                {
                    // On a non-success status the method still falls through to return conf, which
                    // is null at that point, and ErrorString holds the reason phrase.
                    ErrorString=response.ReasonPhrase;
                }
                return conf;
            }
            catch (Exception ex)
            {
                ErrorString=ex.Message;
                return null;
            }

        }

        public async Task<ctxCore.Models.QBOConfig> GetQBOConfig(string confKey)
        {
            try
            {
                // As in GetB2CConfig, the result of BuildPostClient is ignored, and a missing
                // client shows up as an exception handled by the catch.
                BuildPostClient();

                ctxCore.Models.QBOConfig conf = null;
                // Same endpoint and query as GetConfigString. This method deserializes the body
                // into QBOConfig, while GetConfigString returns the text unparsed.
                var path = ctxAPIMappings.GetGeneralConfigURL + "?ConfKey=" + confKey + "&AppKey=" + AppKey;
                var response = await client.GetAsync(path);
                if (response.IsSuccessStatusCode)
                {
                    var jsn = await response.Content.ReadAsStringAsync();
                    var options = new JsonSerializerOptions()
                    {
                        PropertyNameCaseInsensitive = true,
                    };
                    conf = JsonSerializer.Deserialize<ctxCore.Models.QBOConfig>(jsn, options);
                }
                else
                {
                    ErrorString=response.ReasonPhrase;
                }
                // Null comes back both after a failed status and after a "null" body; only the
                // first sets ErrorString.
                return conf;
            }
            catch (Exception ex)
                {
                ErrorString=ex.Message;
                return null;
                }

            }

            public async Task<string> GetConfigString(string confKey)
            {
                try
                {
                    BuildPostClient();

                    // Starts as "", so a failed status returns "" while an exception returns null,
                    // letting a caller tell the two cases apart.
                    string ans = "";
                    var path = ctxAPIMappings.GetGeneralConfigURL + "?ConfKey=" + confKey + "&AppKey=" + AppKey;
                    var response = await client.GetAsync(path);
                    if (response.IsSuccessStatusCode)
                    {
                        // The body is returned exactly as received, with no JSON parsing or
                        // trimming.
                        ans = await response.Content.ReadAsStringAsync();
                    }
                    else
                    {
                        ErrorString=response.ReasonPhrase;
                    }
                    return ans;
                }
                catch (Exception ex)
                {
                    ErrorString=ex.Message;
                    return null;
                }
            }

            public async Task<bool> AddProjectUserActivation(string ProjectId, string Action, string RecId)
        {
            try
            {
                // This method checks BuildPostClient and returns false before sending anything if
                // it failed, unlike the three configuration getters above.
                if (!BuildPostClient())
                {
                    return false;
                }
                var myUrl = new Uri(ctxAPIMappings.ctxRegisterUsersUrl + "?ProjectId=" + ProjectId + "&Action=" + Action + "&RecId=" + RecId);



                // A POST with null content sends no body; all three inputs travel only in the
                // query string.
                var response1 = await client.PostAsync(myUrl, null);

                if (response1.IsSuccessStatusCode)
                {
                    return true;
                }
                else
                {
                    // A failed status returns false without touching ErrorString, so ErrorString
                    // may still describe an earlier call.
                    return false;
                }
            }
            catch (Exception ex)
            {
                // ex.InnerException can be null, for example for a NullReferenceException; the
                // outer message is used then.
                ErrorString=ex.InnerException?.Message ?? ex.Message;
                return false;
            }
        }
        public async Task<string> AddNewProjectUser(string nme, string email, UserAppProfile profile)
        {
            try
            {
                if (!BuildPostClient())
                {
                    return "";
                }
                // Name and email pass through Esc. A '+' or '&' in an address is therefore sent as
                // %2B or %26 and stays part of the value.
                var myUrl = new Uri(ctxAPIMappings.ctxRegisterNewUserUrl + "?UserName=" + Esc(nme) + "&UserEmail=" + Esc(email));

                // The profile is serialized with default System.Text.Json options, so JSON
                // property names keep the C# property casing.
                HttpContent newContent = new StringContent(System.Text.Json.JsonSerializer.Serialize(profile),
                                            System.Text.Encoding.UTF8, "application/json");

                // Query parameters identify the new user, and the app profile travels as the JSON
                // body of the same POST.
                var response1 = await client.PostAsync(myUrl, newContent);

                if (response1.IsSuccessStatusCode)
                {
                    // Get the result as a JSON string
                    return await response1.Content.ReadAsStringAsync();

                }
                else
                {
                    ErrorString=response1.ReasonPhrase;
                    // "" is also what a build failure or an exception returns, and a successful
                    // reply with an empty body looks the same. Only ErrorString tells these cases
                    // apart.
                    return "";
                }
            }
            catch (Exception ex)
            {
                ErrorString=ex.InnerException?.Message ?? ex.Message;
                return "";
            }
        }

        public async Task<ProjectUser> GetUsersActivationProfile(ProjectUser u)
        {
            try

            {
                ProjectUser user = null;
                // On a build failure the method returns null without appending anything, leaving
                // the message BuildPostClient wrote.
                if (BuildPostClient() == false)
                {
                    return null;
                }
              
                // Only AppKey goes in the query; the user object u is sent as the JSON body below.
                var myUrl = new Uri(ctxAPIMappings.AcivateUserUrl + "?AppKey=" + AppKey);

                HttpContent newContent = new StringContent(System.Text.Json.JsonSerializer.Serialize(u),
                                            System.Text.Encoding.UTF8, "application/json");

               
                var response = await client.PostAsync(myUrl, newContent);

                if (response.IsSuccessStatusCode)

                {
                    var jsn = await response.Content.ReadAsStringAsync();
                    var options = new JsonSerializerOptions()
                    {
                        PropertyNameCaseInsensitive = true,
                    };
                    // The reply is read as a single ProjectUser, using the same case-insensitive
                    // options as the other readers.
                    user = JsonSerializer.Deserialize<ProjectUser>(jsn, options);
                }
                else
                {
                    ErrorString=response.ReasonPhrase;
                }
                // Null here means either a failed status, with ErrorString set to the reason
                // phrase, or a body of "null".
                return user;
            }
            catch (Exception ex)
            {
                // The exception text is appended to whatever ErrorString already held, after a
                // space. Repeated failures therefore build up a longer string until one of the
                // methods that clears it runs.
                ErrorString = ErrorString + " " + (ex.InnerException?.Message ?? ex.Message);
                return null;
            }

        }
        public async Task<ProjectUser> AddDemoUser(string infoText, string userEmail)
        {
            try
            {
                ProjectUser user = null;
                if (BuildPostClient() == false)
                {
                    return null;
                }

                // A GET whose inputs all sit in the query. InfoText and UserEmail pass through
                // Esc; AppKey is added as it stands.
                var myUrl = new Uri(ctxAPIMappings.AddDemoUserURL + "?AppKey=" + AppKey
                   + "&InfoText=" + Esc(infoText)
                   + "&UserEmail=" + Esc(userEmail));
              
                HttpResponseMessage response = await client.GetAsync(myUrl);

                if (response.IsSuccessStatusCode)

                {
                    var jsn = await response.Content.ReadAsStringAsync();
                    var options = new JsonSerializerOptions()
                    {
                        PropertyNameCaseInsensitive = true,
                    };
                    // A successful reply is expected to be one ProjectUser object, not a list.
                    user = JsonSerializer.Deserialize<ctxCore.Models.ProjectUser>(jsn, options);
                }
                else
                {
                    ErrorString=response.ReasonPhrase;
                }
                return user;
            }
            catch (Exception ex)
            {
                ErrorString = ErrorString + " " + (ex.InnerException?.Message ?? ex.Message);
                return null;
            }
        }

        /// <summary>
        /// A POST with no body to torrelorStaffUrl. Only the success status is returned; on failure
        /// ErrorString is left as it was.
        /// </summary>
        public async Task<bool> AddIxrolorStaff(string ProjectId, string displayname, string email)
        {
            try
            {
                if (!BuildPostClient())
                {
                    return false;
                }
                // Email and DisplayName pass through Esc, while ProjectId is added as given.
                var myUrl = new Uri(ctxAPIMappings.torrelorStaffUrl + "?ProjectId=" + ProjectId + "&Email=" + Esc(email)
                   + "&DisplayName=" + Esc(displayname));
                

                // Sent as a POST with no body; the reply content is never read.
                var response1 = await client.PostAsync(myUrl, null);

                if (response1.IsSuccessStatusCode)
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }
            catch (Exception ex)
            {
                ErrorString=ex.InnerException?.Message ?? ex.Message;
                return false;
            }
        }


        public async Task<bool> AddUsersSession(string ProjectId, string app)
        {
            try
            {
                if (!BuildPostClient())
                {
                    return false;
                }
                // ProjectId and the app name are placed in the query as given.
                var myUrl = new Uri(ctxAPIMappings.SessionUrl + "?ProjectId=" + ProjectId + "&AppName=" + app);


                // Only the status of this bodiless POST matters; the reply content is ignored.
                var response1 = await client.PostAsync(myUrl, null);

                if (response1.IsSuccessStatusCode)
                {
                    return true;
                }
                else
                {
                    // A failed status returns false and leaves ErrorString unchanged.
                    return false;
                }
            }
            catch (Exception ex)
            {
                ErrorString=ex.InnerException?.Message ?? ex.Message;
                return false;
            }
        }

        public async Task<List<ctxCore.Models.ProjectUser>> GetUsersProfiles()
        {
            try

            {
                List<ctxCore.Models.ProjectUser> user = null;
                if (BuildPostClient() == false)
                {
                    return null;
                }

                // Lists profiles for the current AppKey alone; no project or user filter is sent.
                var myUrl = new Uri(ctxAPIMappings.ctxRequestUserProfilesUrl + "?AppKey=" + AppKey);



                HttpResponseMessage response = await client.GetAsync(myUrl);

                if (response.IsSuccessStatusCode)

                {
                    var jsn = await response.Content.ReadAsStringAsync();
                    var options = new JsonSerializerOptions()
                    {
                        PropertyNameCaseInsensitive = true,
                    };
                    // A JSON array maps to the list. An empty array gives an empty list rather
                    // than null, so null means a failure, an exception or a "null" body.
                    user = JsonSerializer.Deserialize<List<ctxCore.Models.ProjectUser>>(jsn, options);
                }
                else
                {
                    ErrorString=response.ReasonPhrase;
                }
                return user;
            }
            catch (Exception ex)
            {
                ErrorString = ErrorString + " " + (ex.InnerException?.Message ?? ex.Message);
                return null;
            }
        }

        public async Task<List<ctxCore.Models.ProjectUser>> GetUsersActivationProfiles()
        {
            try

            {
                List<ctxCore.Models.ProjectUser> plist = null;
                if (BuildPostClient() == false)
                {
                    return null;
                }

                // Same flow as GetUsersProfiles, but against the activation-profiles endpoint.
                var myUrl = new Uri(ctxAPIMappings.ctxRequestUserActivationProfilesUrl + "?AppKey=" + AppKey);



                HttpResponseMessage response = await client.GetAsync(myUrl);

                if (response.IsSuccessStatusCode)

                {
                    var jsn = await response.Content.ReadAsStringAsync();
                    var options = new JsonSerializerOptions()
                    {
                        PropertyNameCaseInsensitive = true,
                    };
                    // The reply is read as a list of ProjectUser, just like the profile list.
                    plist = JsonSerializer.Deserialize<List<ctxCore.Models.ProjectUser>>(jsn, options);
                }
                else
                {
                    ErrorString=response.ReasonPhrase;
                }
                return plist;
            }
            catch (Exception ex)
            {
                ErrorString = ErrorString + " " + (ex.InnerException?.Message ?? ex.Message);
                return null;
            }
        }
        public async Task<List<ctxCore.Models.ProjectUser>> GetAllProjectUsersProfiles(string projectId)
        {
            try

            {
                List<ctxCore.Models.ProjectUser> prj = null;
                if (BuildPostClient() == false)
                {
                    return null;
                }

                // Shares its endpoint with GetAllProjectPendingProfiles; the two requests differ
                // only in the Activations flag, "No" here and "Yes" there.
                var myUrl = new Uri(ctxAPIMappings.ctxRequestAllUserProfilesUrl
                    + "?AppKey=" + AppKey
                    + "&ProjectId=" + projectId
                    + "&Activations=No");


                HttpResponseMessage response = await client.GetAsync(myUrl);

                if (response.IsSuccessStatusCode)
                {
                    var jsn = await response.Content.ReadAsStringAsync();
                    var options = new JsonSerializerOptions()
                    {
                        PropertyNameCaseInsensitive = true,
                    };
                    prj = JsonSerializer.Deserialize<List<ctxCore.Models.ProjectUser>>(jsn, options);
                }
                else
                {
                    ErrorString=response.ReasonPhrase;
                }
                return prj;
            }
            catch (Exception ex)
            {
                ErrorString = ErrorString + " " + (ex.InnerException?.Message ?? ex.Message);
                return null;
            }
        }

        public async Task<List<ctxCore.Models.ProjectUser>> GetAllProjectPendingProfiles(string projectId)
        {
            try

            {
                List<ctxCore.Models.ProjectUser> prj = null;
                if (BuildPostClient() == false)
                {
                    return null;
                }

                // Identical to GetAllProjectUsersProfiles except that Activations is "Yes".
                var myUrl = new Uri(ctxAPIMappings.ctxRequestAllUserProfilesUrl
                    + "?AppKey=" + AppKey
                    + "&ProjectId=" + projectId
                    + "&Activations=Yes");


                HttpResponseMessage response = await client.GetAsync(myUrl);

                if (response.IsSuccessStatusCode)

                {
                    var jsn = await response.Content.ReadAsStringAsync();
                    var options = new JsonSerializerOptions()
                    {
                        PropertyNameCaseInsensitive = true,
                    };
                    prj = JsonSerializer.Deserialize<List<ctxCore.Models.ProjectUser>>(jsn, options);
                }
                else
                {
                    ErrorString=response.ReasonPhrase;
                }
                return prj;
            }
            catch (Exception ex)
            {
                ErrorString = ErrorString + " " + (ex.InnerException?.Message ?? ex.Message);
                return null;
            }
        }

        public async Task<List<ctxCore.Models.nordaTecion>> GetUsersConnections(string DisplayName="")
        {
            try

            {
                List<ctxCore.Models.nordaTecion> prj = null;
                if (BuildPostClient() == false)
                {
                    return null;
                }
                Uri myUrl;
                // DisplayName is added only when it is non-empty. With the default "" the request
                // goes to the bare AppUrl with no query string.
                if (!string.IsNullOrEmpty(DisplayName))
                {
                    myUrl = new Uri(ctxAPIMappings.AppUrl + "?DisplayName=" + Esc(DisplayName));
                }
                else
                {
                    myUrl = new Uri(ctxAPIMappings.AppUrl);
                }

                HttpResponseMessage response = await client.GetAsync(myUrl);

                if (response.IsSuccessStatusCode)

                {
                    var jsn = await response.Content.ReadAsStringAsync();
                    var options = new JsonSerializerOptions()
                    {
                        PropertyNameCaseInsensitive = true,
                    };
                    // Connections are read as a list of nordaTecion with the shared
                    // case-insensitive options.
                    prj = JsonSerializer.Deserialize<List<ctxCore.Models.nordaTecion>>(jsn, options);
                }
                else
                {
                    ErrorString=response.ReasonPhrase;
                }
                return prj;
            }
            catch (Exception ex)
            {
                ErrorString = ErrorString + " " + (ex.InnerException?.Message ?? ex.Message);
                return null;
            }
        }
        public async Task<List<ctxCore.Models.nordaTecion>> GetIxrolorConnections(string srch,string DisplayName = "")
        {
            try

            {
                List<ctxCore.Models.nordaTecion> prj = null;
                if (BuildPostClient() == false)
                {
                    return null;
                }
                Uri myUrl;
                // srch is always sent, even when empty: Esc("") gives "", so the query becomes
                // "?ProjectSearch=". DisplayName is added only when non-empty.
                if (!string.IsNullOrEmpty(DisplayName))
                {
                    myUrl = new Uri(ctxAPIMappings.torrelorUrl + "?ProjectSearch=" + Esc(srch) + "&DisplayName=" + Esc(DisplayName));
                }
                else
                { 
                    myUrl = new Uri(ctxAPIMappings.torrelorUrl + "?ProjectSearch=" + Esc(srch));
                }
                    

                HttpResponseMessage response = await client.GetAsync(myUrl);

                if (response.IsSuccessStatusCode)

                {
                    var jsn = await response.Content.ReadAsStringAsync();
                    var options = new JsonSerializerOptions()
                    {
                        PropertyNameCaseInsensitive = true,
                    };
                    // Reply handling matches GetUsersConnections: a list on success, and null with
                    // ErrorString set on a failed status.
                    prj = JsonSerializer.Deserialize<List<ctxCore.Models.nordaTecion>>(jsn, options);
                }
                else
                {
                    ErrorString=response.ReasonPhrase;
                }
                return prj;
            }
            catch (Exception ex)
            {
                ErrorString = ErrorString + " " + (ex.InnerException?.Message ?? ex.Message);
                return null;
            }
        }
        public async Task<List<ctxCore.Models.nordaTecion>?> GetUsersConnectionsWithActivation(string aKey, string DisplayName = "")
        {
            try
            {
                List<ctxCore.Models.nordaTecion> prj = null;
                if (BuildPostClient() == false)
                {
                    return null;
                }
                Uri myUrl;
                if (!string.IsNullOrEmpty(DisplayName))
                {
                    // aKey is added to the query as given, while DisplayName passes through Esc.
                    myUrl = new Uri(ctxAPIMappings.AppUrl + "?ActivationKey=" + aKey + "&DisplayName=" + Esc(DisplayName));
                }
                else
                {
                    myUrl = new Uri(ctxAPIMappings.AppUrl + "?ActivationKey=" + aKey);
                }

                // Sent as a POST with no body; the list of connections comes back in the response
                // content.
                HttpResponseMessage response = await client.PostAsync(myUrl, null);

                if (response.IsSuccessStatusCode)

                {
                    var jsn = await response.Content.ReadAsStringAsync();
                    var options = new JsonSerializerOptions()
                    {
                        PropertyNameCaseInsensitive = true,
                    };
                    prj = JsonSerializer.Deserialize<List<ctxCore.Models.nordaTecion>>(jsn, options);
                }
                // A failed status returns null here without setting ErrorString, unlike the
                // GET-based list methods, which record the reason phrase.
                return prj;
            }
            catch (Exception ex)
            {
                // This catch overwrites ErrorString with the outer message instead of appending
                // the inner one.
                ErrorString=ex.Message;
                return null;
            }

        }
        /// <summary>
        /// Every field of arQ goes into the query string, escaped, so free text such as
        /// DemoComments may contain '&amp;' or '#'. A null arQ throws and returns null
        /// through the catch.
        /// </summary>
        public async Task<List<ctxCore.Models.nordaTecion>?> GetDemoActivation(ctxCore.Models.ctxActivationRequest arQ,string DisplayName)
        {
            try
            {
                List<ctxCore.Models.nordaTecion> prj = null;
                if (BuildPostClient() == false)
                {
                    return null;
                }
                // All request data travels in the query string; the POST below carries no body.
                Uri myUrl=new Uri (ctxAPIMappings.DemoUrl 
                    + "?EmailAddress="  +Esc(arQ.EmailAddress) + "&DemoComments=" + Esc(arQ.DemoComments)
                    +"&DemoPhone=" +Esc(arQ.DemoPhone) +"&DemoProjectName=" + Esc(arQ.DemoProjectName)
                    +"&RequestType=" + Esc(arQ .RequestType) +"&DisplayName=" + Esc(DisplayName));
                    

                // Only the status decides whether the reply is parsed; a failed status returns
                // null and leaves ErrorString as it was.
                HttpResponseMessage response = await client.PostAsync(myUrl, null);

                if (response.IsSuccessStatusCode)

                {
                    var jsn = await response.Content.ReadAsStringAsync();
                    var options = new JsonSerializerOptions()
                    {
                        PropertyNameCaseInsensitive = true,
                    };
                    prj = JsonSerializer.Deserialize<List<ctxCore.Models.nordaTecion>>(jsn, options);
                }
                return prj;
            }
            catch (Exception ex)
            {
                ErrorString=ex.Message;
                return null;
            }

        }
        public async Task<string> UpdateProjectUsersRoles(string ProjectId, string uRef, string Action)
        {
            try
            {
                if (BuildPostClient() == false)
                {
                    return "";
                }


                // ProjectId, the user reference and the action are concatenated into the query
                // without escaping.
                var myUrl = new Uri(ctxAPIMappings.ctxUpdateProjectUsersRoleUrl + "?ProjectId=" + 
                        ProjectId + "&ThisUser=" + uRef + "&Action=" + Action);
                 // Post request sent to myUrl
                var response1 = await client.PostAsync(myUrl, null);
                string ans;
                if (response1.IsSuccessStatusCode)
                {
                    // On success the method returns the ProjectId it was given; the response
                    // content is not read.
                    return ProjectId;
                }
                else
                {
                    ans="";
                }
                // "" means a failed status and is also returned when BuildPostClient fails, while
                // an exception returns null.
                return ans;
            }
            catch (Exception ex)
            {
                ErrorString=ex.Message;
                return null;
            }
        }

        public async Task<ctxProjectPublicInfo?> GetProjectPublicInfo(string ProjectId)
        {
            try

            {
                ctxProjectPublicInfo prj = null;
                if (BuildPostClient() == false)
                {
                    return null;
                }
                // ProjectId is the only query parameter; the reply is one ctxProjectPublicInfo
                // object.
                var myUrl = new Uri(ctxAPIMappings.ctxRequestProjectPublicInfoUrl + "?ProjectId=" + ProjectId);

                HttpResponseMessage response = await client.GetAsync(myUrl);

                if (response.IsSuccessStatusCode)

                {
                    var jsn = await response.Content.ReadAsStringAsync();
                    var options = new JsonSerializerOptions()
                    {
                        PropertyNameCaseInsensitive = true,
                    };
                    // The reply is read as one object with the shared case-insensitive options.
                    prj = JsonSerializer.Deserialize<ctxProjectPublicInfo>(jsn, options);
                }
                else
                {
                    ErrorString=response.ReasonPhrase;
                }
                return prj;
            }
            catch (Exception ex)
            {
                ErrorString = ErrorString + " " + (ex.InnerException?.Message ?? ex.Message);
                return null;
            }
        }

        public async Task<ctxProjectDetails?> GetProjectDetails(string ProjectId)
        {
            try

            {
                ctxProjectDetails prj = null;
                if (BuildPostClient() == false)
                {
                    return null;
                }
                // Same flow as GetProjectPublicInfo, but against the project-details endpoint and
                // type.
                var myUrl = new Uri(ctxAPIMappings.ctxRequestProjectDetailsUrl + "?ProjectId=" + ProjectId);

                HttpResponseMessage response = await client.GetAsync(myUrl);

                if (response.IsSuccessStatusCode)

                {
                    var jsn = await response.Content.ReadAsStringAsync();
                    var options = new JsonSerializerOptions()
                    {
                        PropertyNameCaseInsensitive = true,
                    };
                    prj = JsonSerializer.Deserialize<ctxProjectDetails>(jsn, options);
                }
                else
                {
                    ErrorString=response.ReasonPhrase;
                }
                return prj;
            }
            catch (Exception ex)
            {
                ErrorString = ErrorString + " " + (ex.InnerException?.Message ?? ex.Message);
                return null;
            }
        }

        public async Task<List<ctxSimpleProjectUser>?> GetProjectUsers(string ProjectId, string UserType)
        {
            try

            {
                List<ctxSimpleProjectUser> prj = null;
                if (BuildPostClient() == false)
                {
                    return null;
                }
                // UserType is sent as given and selects which users of the project the server
                // lists.
                var myUrl = new Uri(ctxAPIMappings.ctxRequestProjectUsersUrl + "?ProjectId=" + ProjectId + "&UserType=" + UserType);

                HttpResponseMessage response = await client.GetAsync(myUrl);

                if (response.IsSuccessStatusCode)

                {
                    var jsn = await response.Content.ReadAsStringAsync();
                    var options = new JsonSerializerOptions()
                    {
                        PropertyNameCaseInsensitive = true,
                    };
                    // Users are read as a list of ctxSimpleProjectUser.
                    prj = JsonSerializer.Deserialize<List<ctxSimpleProjectUser>>(jsn, options);
                }
                else
                {
                    ErrorString=response.ReasonPhrase;
                }
                return prj;
            }
            catch (Exception ex)
            {
                ErrorString = ErrorString + " " + (ex.InnerException?.Message ?? ex.Message);
                return null;
            }
        }
        public async Task<string> GetJsnResultFromData(string urlText)
        {
            try
            {
                string ans = "";
                // A build failure returns null, while a failed status later returns "". The two
                // outcomes stay distinguishable.
                if (BuildPostClient() == false)
                {
                    return null;
                }
                // urlText is appended directly to DataRootURL with no separator added, so it must
                // carry its own path separator and any query string.
                var myUrl = new Uri(ctxAPIMappings.DataRootURL + urlText);
                HttpResponseMessage response = await client.GetAsync(myUrl);
                if (response.IsSuccessStatusCode)
                {
                    // Get the result as a JSON string
                    ans = await response.Content.ReadAsStringAsync();

                }
                // A failed status returns "" and leaves ErrorString unchanged.
                return ans;
            }
            catch (Exception ex)
            {
                ErrorString=ex.Message;
                return null;
            }
        }
        public async Task<int> GetProgressResult(string urlText)
        {
            try
            {
                // A build failure reports -1, the same value as an unexpected status.
                if (BuildPostClient() == false)
                {
                    return -1;
                }
                var myUrl = new Uri(ctxAPIMappings.DataRootURL + urlText);
                HttpResponseMessage response = await client.GetAsync(myUrl);
                // Status is mapped to a code: 200 gives 1, 102 gives 0, and any other status gives
                // -1. That includes other success codes such as 201 or 204, since only OK is
                // tested exactly. An exception gives -2.
                if (response.StatusCode==HttpStatusCode.OK)
                {
                    return 1;
                }               
                else
                {
                    // 102 is compared through a cast of the raw number to HttpStatusCode.
                    if (response.StatusCode==(HttpStatusCode)102)
                    {
                        return 0;
                    }
                    else
                    {
                        return -1;
                    }
                }
            }
            catch (Exception ex)
            {
                ErrorString=ex.Message;
                return -2;
            }
        }

        public async Task<string> UpdateObjectOnData(string jsn, string urlText)
        {
            try
            {
                string ans = "";
                if (BuildPostClient() == false)
                {
                    // Null on a build failure, "" on a failed status, and the raw reply on
                    // success.
                    return null;
                }
                var crLink = ctxAPIMappings.DataRootURL + urlText;
                // jsn is sent exactly as given, with no check that it is valid JSON.
                HttpContent newContent = new StringContent(jsn,
                                                System.Text.Encoding.UTF8, "application/json");
                // As in GetJsnResultFromData, the target is DataRootURL followed directly by
                // urlText.
                var myUrl = new Uri(crLink);
                var response1 = await client.PostAsync(myUrl, newContent);
                if (response1.IsSuccessStatusCode)
                {
                    // Get the result as a JSON string
                    ans = await response1.Content.ReadAsStringAsync();

                }
                // A failed status leaves ans as "" and does not set ErrorString.
                return ans;
            }
            catch (Exception ex)
            {
                ErrorString=ex.Message;
                return null;
            }
        }

        public async Task<string?> UpdateProjectPublicInfo(ctxProjectPublicInfo prj)
        {
            try
            {
                if (BuildPostClient() == false)
                {
                    return "";
                }


                // No query parameters are used; the project travels entirely in the JSON body.
                var myUrl = new Uri(ctxAPIMappings.ctxUpdateProjectPublicInfoUrl);
                string ans = "";
                HttpContent newContent = new StringContent(System.Text.Json.JsonSerializer.Serialize(prj),
                                            System.Text.Encoding.UTF8, "application/json");
                var response1 = await client.PostAsync(myUrl, newContent);
                if (response1.IsSuccessStatusCode)
                {
                    // Get the result as a JSON string
                    ans = await response1.Content.ReadAsStringAsync();
                    // Every double quote is removed from the body. A JSON string reply "\"42\""
                    // becomes 42, and any quotes inside the value are removed as well.
                    ans=ans.Replace("\"", "");
                    return ans;
                }
                else
                {
                    // ans is still "" here, so a failed status returns "" without setting
                    // ErrorString, just like a build failure. Only an exception returns null.
                    return ans ;
                }
            }
            catch (Exception ex)
            {
                ErrorString=ex.Message;
                return null;
            }

        }
        public async Task<string?> UpdateProjectDetails(ctxProjectDetails prj)
        {
            try
            {
                if (BuildPostClient() == false)
                {
                    return "";
                }


                var myUrl = new Uri(ctxAPIMappings.ctxUpdateProjectDetailsUrl);
                string ans = "";
                HttpContent newContent = new StringContent(System.Text.Json.JsonSerializer.Serialize(prj),
                                            System.Text.Encoding.UTF8, "application/json");
                var response1 = await client.PostAsync(myUrl, newContent);
                if (response1.IsSuccessStatusCode)
                {
                    // Get the result as a JSON string
                    ans = await response1.Content.ReadAsStringAsync();
                    // Same quote stripping as UpdateProjectPublicInfo, applied to the reply for
                    // project details.
                    ans=ans.Replace("\"", "");
                    return ans;
                }
                else
                {
                    return ans;
                }
            }
            catch (Exception ex)
            {
                ErrorString=ex.Message;
                return null;
            }

        }

        public async Task<bool> UpdateUserGeneralProfile(ctxCore.Models.UserGeneralProfile p)
        {
            try
            {
                // ErrorString is cleared first, so after a false return it holds only this call's
                // reason.
                ErrorString = "";
                if (BuildPostClient()==false)
                {
                    return false;
                }


                var myUrl = new Uri(ctxAPIMappings.UpdateUserGeneralProfileUrl);


                HttpContent newContent = new StringContent(System.Text.Json.JsonSerializer.Serialize(p),
                                            System.Text.Encoding.UTF8, "application/json");
                // The profile is the whole JSON body and the URL carries no query; success is
                // judged by status alone.
                var response1 = await client.PostAsync(myUrl, newContent);
                if (response1.IsSuccessStatusCode)
                {

                    return true;
                }
                else
                {
                    ErrorString=response1.ReasonPhrase;
                    return false;
                }
            }
            catch (Exception ex)
            {
                ErrorString=ex.Message;
                return false;
            }

        }

        public async Task<bool> UpdateUserAppProfile(ctxCore.Models.UserAppProfile p)
        {
            try
            {
                // Same clearing as in UpdateUserGeneralProfile, so a false return explains only
                // this call.
                ErrorString = "";
                if (BuildPostClient() == false)
                {
                    return false;
                }
                var myUrl =new Uri(ctxAPIMappings.UpdateUserAppProfileUrl) ;


                HttpContent newContent = new StringContent(System.Text.Json.JsonSerializer.Serialize(p),
                                                System.Text.Encoding.UTF8, "application/json");
                // Only the status is checked; the response content is ignored.
                var response1 = await client.PostAsync(myUrl, newContent);
                if (response1.IsSuccessStatusCode)
                {

                    return true;
                }
                else
                {
                    ErrorString = response1.ReasonPhrase;
                    return false;
                }
            }
            catch (Exception ex)
            {
                ErrorString=ex.Message;
                return false;
            }

        }

        public async Task<string> DeleteProjectUser(ProjectUser p, string projectId)
        {
            try
            {
                // ErrorString is cleared so that an "Error" return is explained only by this call.
                ErrorString = "";
                var jsn = "";
                if (BuildPostClient() == false)
                {
                    return "Error";
                }
                // AppKey and projectId are placed in the query, and the user to delete travels as
                // the JSON body.
                var myUrl = new Uri(ctxAPIMappings.ctxDeleteUserProfileUrl 
                    +"?AppKey=" + AppKey 
                    + "&ProjectId=" + projectId);


                HttpContent newContent = new StringContent(System.Text.Json.JsonSerializer.Serialize(p),
                                            System.Text.Encoding.UTF8, "application/json");
                var response1 = await client.PostAsync(myUrl, newContent);
                if (response1.IsSuccessStatusCode)
                {
                    jsn =await response1.Content.ReadAsStringAsync();
                    // A successful reply body is returned as received; a body consisting of the
                    // text Error would look like the failure sentinel.
                    return jsn;
                }
                else
                {
                    ErrorString=response1.ReasonPhrase;
                    return "Error";
                }
            }
            catch (Exception ex)
            {
                ErrorString=ex.Message;
                return "Error";
            }

        }

        #region SQLFunctions

        /// <summary>
        /// Newtonsoft.Json is used in both directions here. Its DataTable converter builds the
        /// table's columns and rows from a JSON array of row objects.
        /// </summary>
        public async Task<DataTable> GetDataTableAsync(ctxLegacyMessage msg, string ProjectId)
        {
            try
            {
                if (BuildPostClient() == false)
                {
                    return null;
                }
                DataTable Dt = null;
                // All four SQL methods post to the same RunSQLUrl with the same query; they differ
                // only in how they read the reply.
                var myUrl = new Uri(ctxAPIMappings.RunSQLUrl + "?ProjectId=" + ProjectId + "&AppKey=" + AppKey);

                // msg is serialized with Newtonsoft defaults, not the System.Text.Json settings
                // used elsewhere in the class.
                var jsnObct = JsonConvert.SerializeObject(msg);
                HttpContent newContent = new StringContent(jsnObct,
                                                System.Text.Encoding.UTF8, "application/json");
                var response1 = await client.PostAsync(myUrl, newContent);
                if (response1.IsSuccessStatusCode)
                {                   
                    jsnObct = await response1.Content.ReadAsStringAsync();                 
                    Dt = JsonConvert.DeserializeObject<DataTable>(jsnObct);

                }
                else
                {
                    ErrorString = response1.ReasonPhrase;
                }
                return Dt;
            }
            catch (Exception ex)
            {
                // Only an inner exception's message is appended. An exception without one, such as
                // a parse error on the reply, leaves ErrorString unchanged, so null may come back
                // with no new message.
                if (ex.InnerException!=null)
                {
                    ErrorString = ErrorString + " " + ex.InnerException.Message;
                }
                return null;
            }

        }
        public async Task<DataRow> GetDataRowAsync(ctxLegacyMessage msg, string ProjectId)
        {
            try
            {
                if (BuildPostClient() == false)
                {
                    return null;
                }
                DataRow RW = null;
                var myUrl = new Uri(ctxAPIMappings.RunSQLUrl + "?ProjectId=" + ProjectId + "&AppKey=" + AppKey);

                var jsnObct = JsonConvert.SerializeObject(msg);
                HttpContent newContent = new StringContent(jsnObct,
                                                System.Text.Encoding.UTF8, "application/json");
                var response1 = await client.PostAsync(myUrl, newContent);
                if (response1.IsSuccessStatusCode)
                {
                    jsnObct = await response1.Content.ReadAsStringAsync();
                    // The reply is deserialized as one DataRow through JsonConvert rather than as
                    // a table.
                    RW = JsonConvert.DeserializeObject<DataRow>(jsnObct);

                }
                else
                {
                    ErrorString = response1.ReasonPhrase;
                }
                return RW;
            }
            catch (Exception ex)
            {
                if (ex.InnerException!=null)
                {
                    ErrorString = ErrorString + " " + ex.InnerException.Message;
                }
                return null;
            }

        }
        public async Task<bool> ExecuteSQLAsync(ctxLegacyMessage msg, string ProjectId)
        {
            try
            {
                if (BuildPostClient() == false)
                {
                    return false;
                }
                // Only the status decides the result; the reply content is never read.
                bool ans = false;
                var myUrl = new Uri(ctxAPIMappings.RunSQLUrl + "?ProjectId=" + ProjectId + "&AppKey=" + AppKey);

                var jsnObct = JsonConvert.SerializeObject(msg);
                HttpContent newContent = new StringContent(jsnObct,
                                                System.Text.Encoding.UTF8, "application/json");
                var response1 = await client.PostAsync(myUrl, newContent);
                if (response1.IsSuccessStatusCode)
                {
                    ans=true;
                }
                else
                {
                    ErrorString = response1.ReasonPhrase;
                }
                return ans;
            }
            catch (Exception ex)
            {
                if (ex.InnerException!=null)
                {
                    ErrorString = ErrorString + " " + ex.InnerException.Message;
                }
                return false;
            }

        }
        public async Task<string> GetOneValueFromSQLAsync(ctxLegacyMessage msg, string ProjectId)
        {
            try
            {
                if (BuildPostClient() == false)
                {
                    return string.Empty;
                }
                string ans = string.Empty;
                var myUrl = new Uri(ctxAPIMappings.RunSQLUrl + "?ProjectId=" + ProjectId + "&AppKey=" + AppKey);

                var jsnObct = JsonConvert.SerializeObject(msg);
                HttpContent newContent = new StringContent(jsnObct,
                                                System.Text.Encoding.UTF8, "application/json");
                var response1 = await client.PostAsync(myUrl, newContent);
                if (response1.IsSuccessStatusCode)
                {
                    // The body is returned as raw text, with no JSON parsing and no quote
                    // stripping.
                    ans = await response1.Content.ReadAsStringAsync();
                }
                else
                {
                    ErrorString = response1.ReasonPhrase;
                }                
                // string.Empty comes back on every failure path, the same as a successful empty
                // reply, so ErrorString is the only way to tell them apart.
                return ans;
            }
            catch (Exception ex)
            {
                if (ex.InnerException!=null)
                {
                    ErrorString = ErrorString + " " + ex.InnerException.Message;
                }
                return string.Empty;
            }

        }
        #endregion
        #region SQLProcFunctions

        public async Task<DataTable> GetDataTableFromProcAsync(ProcRunner rnr, string ProjectId)
        {
            try
            {
                if (BuildPostClient() == false)
                {
                    return null;
                }
                DataTable Dt = null;
                // Procedure calls go to ProcRunnerUrl with the same ProjectId and AppKey query
                // used by the SQL methods.
                var myUrl = new Uri(ctxAPIMappings.ProcRunnerUrl + "?ProjectId=" + ProjectId + "&AppKey=" + AppKey);

                // The ProcRunner is serialized with Newtonsoft, and a successful reply is read
                // back as a DataTable the same way as in GetDataTableAsync.
                var jsnObct = JsonConvert.SerializeObject(rnr);
                HttpContent newContent = new StringContent(jsnObct,
                                                System.Text.Encoding.UTF8, "application/json");
                var response1 = await client.PostAsync(myUrl, newContent);
                if (response1.IsSuccessStatusCode)
                {
                    jsnObct = await response1.Content.ReadAsStringAsync();
                    Dt = JsonConvert.DeserializeObject<DataTable>(jsnObct);

                }
                else
                {
                    ErrorString = response1.ReasonPhrase;
                }
                return Dt;
            }
            catch (Exception ex)
            {
                // As in the SQL methods, only an inner exception's message is appended to
                // ErrorString.
                if (ex.InnerException!=null)
                {
                    ErrorString = ErrorString + " " + ex.InnerException.Message;
                }
                return null;
            }

        }
      
        public async Task<bool> ExecuteProcAsync(ProcRunner rnr, string ProjectId)
        {
            try
            {
                if (BuildPostClient() == false)
                {
                    return false;
                }
                bool ans = false;
                var myUrl = new Uri(ctxAPIMappings.ProcRunnerUrl + "?ProjectId=" + ProjectId + "&AppKey=" + AppKey);

                var jsnObct = JsonConvert.SerializeObject(rnr);
                HttpContent newContent = new StringContent(jsnObct,
                                                System.Text.Encoding.UTF8, "application/json");
                var response1 = await client.PostAsync(myUrl, newContent);
                // Success is judged by status alone and the reply content is not read, just as in
                // ExecuteSQLAsync.
                if (response1.IsSuccessStatusCode)
                {
                    ans=true;
                }
                else
                {
                    ErrorString = response1.ReasonPhrase;
                }
                return ans;
            }
            catch (Exception ex)
            {
                if (ex.InnerException!=null)
                {
                    ErrorString = ErrorString + " " + ex.InnerException.Message;
                }
                return false;
            }

        }
        #endregion
    }
}
