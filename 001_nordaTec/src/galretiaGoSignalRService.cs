/*
 * Connects to a live messaging hub for one project and wraps the HTTP endpoints that send
 * messages, manage group membership, list users and fetch or clear cached messages. ConnectAsync
 * must run first: it stores the project identifiers, builds the shared HttpClient through
 * PrepareClient, fetches a hub URL and access token from a negotiation endpoint, then opens a
 * SignalR connection with automatic reconnect. Hub pushes named "newMessage" pass through
 * AddNewMessage and DeserializeMessage and surface as one NewMessageReceived event per message.
 * IsConnected, IsBusy and LastError are shared state updated by most methods, and an optional
 * ProcessLog records connection steps.
 */
using ctxCore;
using nordaTec;
using Microsoft.AspNetCore.SignalR.Client;
using Microsoft.AspNetCore.Http.Connections;
using System.Text;
using System.Text.Json;
using System.Net.Http.Headers;
using ctxCore.Models;
using System.ComponentModel.Design;

namespace nordaTec
{
    public class galretiaGoSignalRService
    {
        public delegate void MessageReceivedHandler(object sender, galretiaGoMessage message);
        /// <summary>
        /// Raised once for each message in a hub push, so an array of three messages fires it three
        /// times.
        /// </summary>
        public event MessageReceivedHandler NewMessageReceived;
        public delegate void ConnectionHandler(object sender, bool successful, string message);
        public event ConnectionHandler Connected;
        /// <summary>
        /// Raised when ConnectAsync fails and when the connection closes while IsDisconecting is
        /// false.
        /// </summary>
        public event ConnectionHandler ConnectionFailed;

        public string AppName { get; set; } = "GALRETIA";
        /// <summary>
        /// Stays null until PrepareClient runs inside ConnectAsync; every HTTP method here uses it.
        /// </summary>
        HttpClient client = null;
        public galretiaProxy AppProxy = null;

        public bool IsConnected { get; private set; }
        public bool IsBusy { get; private set; }
        public HubConnection connection = null;
        /// <summary>
        /// Set by most failing calls, though ConnectAsync reports its errors only through
        /// ConnectionFailed and ProcessLog.
        /// </summary>
        public string LastError = "";

        /// <summary>
        /// Grows by appending only, and only while DoProcessLog is true.
        /// </summary>
        public string ProcessLog = "";
        public bool DoProcessLog = false;
        public string ProjId = "";
        /// <summary>
        /// Hub or group reference sent as the ProjectRef header; when not given it is derived from
        /// the project id.
        /// </summary>
        public string ProjectHub = "";

        public string UserToken = "";

        public galretiaGoSignalRService(string tkn)
        {
            UserToken = tkn;
        }

        /// <summary>
        /// Accepts either a single JSON object or an array of them, since the hub may deliver both
        /// shapes; the payload's ToString text is parsed twice, once to see its root kind and once
        /// to bind it.
        /// </summary>
        public List<galretiaGoMessage> DeserializeMessage(object message)
        {
            var options = new JsonSerializerOptions { PropertyNameCaseInsensitive = true };
            var messages = new List<galretiaGoMessage>();
            // Invalid JSON throws here, and the exception travels up to AddNewMessage.
            using var jsonDoc = JsonDocument.Parse(message.ToString());
            if(jsonDoc.RootElement.ValueKind == JsonValueKind.Array)
            {
                return JsonSerializer.Deserialize<List<galretiaGoMessage>>(message.ToString(), options);
            }
            if(jsonDoc.RootElement.ValueKind == JsonValueKind.Object)
            {
                var msg = JsonSerializer.Deserialize<galretiaGoMessage>(message.ToString(), options);
                if(msg != null)
                {
                    messages.Add(msg);
                }

            }
            // Roots that are neither array nor object, such as a bare string or number, give an
            // empty list and so no events.
            return messages;
        }

        public void AddNewMessage(object message)
        {
            try
            {
                var updatedMessages = DeserializeMessage(message);

                // Guards against a JSON "null" literal inside an array payload deserialising to a
                // null list.
                if(updatedMessages == null)
                {
                    return;
                }

                foreach(var item in updatedMessages)
                {
                    NewMessageReceived?.Invoke(this, item);
                }
            }
            catch (Exception ex)
            {
                LastError = ex.Message;
                // Records the message and rethrows, so the hub client also sees the failure.
                throw;
            }

        }

        private void AddToProcessLog(string s)
        {
            // Each entry goes on a new line with a leading and trailing space around the break.
            ProcessLog = ProcessLog + " " + Environment.NewLine + " " + s;

        }
        /// <summary>
        /// Posts the message as JSON to the send endpoint and returns true only on a success
        /// status; any exception is stored in LastError and gives false.
        /// </summary>
        public async Task<bool> SendMessageAsync(galretiaGoMessage msg)
        {
            try
            {
                IsBusy = true;
                // Serialised with default options, so property names go out exactly as declared on
                // galretiaGoMessage.
                var sendContent = new StringContent(JsonSerializer.Serialize(msg), Encoding.UTF8, "application/json");
                var response = await client.PostAsync(galretiaAPIMappings.SendMessageUrl, sendContent);

                if (response.IsSuccessStatusCode)
                {
                    string raw = await response.Content.ReadAsStringAsync();
                    IsBusy = false;
                    return true;

                }
                IsBusy = false;
                return false;

            }
            catch (Exception ex)
            {
                LastError = ex.Message;
                return false;

            }
        }

        /// <summary>
        /// Same flow as SendMessageAsync but posted to the system-message endpoint.
        /// </summary>
        public async Task<bool> SendSystemMessageAsync(galretiaGoMessage msg)
        {
            try
            {
                IsBusy = true;
                var sendContent = new StringContent(JsonSerializer.Serialize(msg), Encoding.UTF8, "application/json");
                var response = await client.PostAsync(galretiaAPIMappings.SendSystemMessageUrl, sendContent);

                if (response.IsSuccessStatusCode)
                {
                    string raw = await response.Content.ReadAsStringAsync();
                    IsBusy = false;
                    return true;

                }
                IsBusy = false;
                return false;

            }
            catch (Exception ex)
            {
                LastError = ex.Message;
                return false;
                
            }
        }


        /// <summary>
        /// Posts the group name as a plain-text body; the project headers set in PrepareClient tell
        /// the server which project the group belongs to.
        /// </summary>
        public async Task<bool> JoinGroup(string gp)
        {
            try
            {
                IsBusy = true;

                if (DoProcessLog) AddToProcessLog("StartedJoinedGroup");

                var sendContent = new StringContent(gp, Encoding.UTF8, "text/plain");
                var response = await client.PostAsync(galretiaAPIMappings.AddToSignalRGroupUrl, sendContent);

                if (response.IsSuccessStatusCode)
                {
                    if (DoProcessLog) AddToProcessLog("SuccessCode");
                    string raw = await response.Content.ReadAsStringAsync();
                    IsBusy = false;
                    return true;

                }
                if (DoProcessLog) AddToProcessLog("FailedToJoin: " + response.ReasonPhrase);
                IsBusy = false;
                return false;

            }
            catch (Exception ex)
            {
                if (DoProcessLog) AddToProcessLog("GroupJoinER: " + ex.Message);
                LastError = ex.Message;
                return false;

            }
        }

        /// <summary>
        /// Mirror of JoinGroup against the remove endpoint, without process logging.
        /// </summary>
        public async Task<bool> LeaveGroup(string gp)
        {
            try
            {
                IsBusy = true;
                var sendContent = new StringContent(gp, Encoding.UTF8, "text/plain");
                var response = await client.PostAsync(galretiaAPIMappings.RemoveFromSignalRProjectGroupUrl, sendContent);

                if (response.IsSuccessStatusCode)
                {
                    string raw = await response.Content.ReadAsStringAsync();
                    IsBusy = false;
                    return true;

                }
                IsBusy = false;
                return false;

            }
            catch (Exception ex)
            {
                LastError = ex.Message;
                return false;

            }
        }


        /// <summary>
        /// Builds a fresh client on each call, so repeated connects do not add duplicate headers to
        /// an old one.
        /// </summary>
        private void PrepareClient()
        {
            try
            {
                var factory = new galretiaClientFactory(AppProxy);

                client = factory.GetHttpClient();
                client.DefaultRequestHeaders.Authorization = new AuthenticationHeaderValue("Bearer", UserToken);
                
                // ProjId and ProjectHub must already be set, which ConnectAsync does before
                // calling this.
                client.DefaultRequestHeaders.Add("ProjectId", ProjId);
                client.DefaultRequestHeaders.Add("ProjectRef", ProjectHub);
                client.DefaultRequestHeaders.Add("AppName", AppName);
            }
            catch (Exception)
            {
                throw;
            }
        }



        /// <summary>
        /// Sequence matters: identifiers, then client, then negotiation, then hub connection,
        /// because each step reads what the previous one stored.
        /// </summary>
        public async Task<bool> ConnectAsync(string prj, string projHub = "")
        {
            try
            {

                if(string.IsNullOrEmpty(projHub))
                {
                    // Example: prj "ab-12-cd" with no hub given gives ProjectHub "ab12cd".
                    projHub = prj.Replace("-", "");
                }
                ProjectHub = projHub;
                ProjId = prj;
                if (DoProcessLog) AddToProcessLog("Prj " + ProjId + " hb: " + ProjectHub);

                IsBusy = true;
                PrepareClient();

                // A non-success status throws from GetStringAsync and lands in the catch below.
                var raw = await client.GetStringAsync(galretiaAPIMappings.GetctxGoLiveConnectionUrl);


                if (DoProcessLog) AddToProcessLog("Negotiated");
                // Deserialize the content into the NegotiateInfo model
                var options = new JsonSerializerOptions();
                options.PropertyNameCaseInsensitive = true;
                // The negotiation reply supplies the hub URL and the token used to open it.
                NegotiateInfo negotiate = JsonSerializer.Deserialize<NegotiateInfo>(raw, options);



                if (DoProcessLog) AddToProcessLog($"Deserial {negotiate.Url} tknlen {negotiate.AccessToken.Length}");

                connection = new HubConnectionBuilder()
                .WithUrl(negotiate.Url, options =>
                {
                    // The token captured from negotiation is returned on every request, including
                    // automatic reconnect attempts.
                    options.AccessTokenProvider = async () => negotiate.AccessToken;
                })
                .WithAutomaticReconnect()
                .Build();

                // Registers the handler before StartAsync so no push arriving right after start is
                // missed.
                connection.On<object>("newMessage", AddNewMessage);

                if (DoProcessLog) AddToProcessLog("Prepped Conn");


                // Closed fires only after automatic reconnect gives up or the connection is
                // stopped.
                connection.Closed += Connection_Closed;

                await connection.StartAsync();
                if (DoProcessLog) AddToProcessLog("Started");


                // Connection state is set only after StartAsync finishes, so IsConnected is never
                // true for a half-open connection.
                IsConnected = true;
                IsBusy = false;
                Connected?.Invoke(this, true, "Connection successful.");
                return true;
            }
            catch (Exception ex)
            {
                if (DoProcessLog) AddToProcessLog("error: " + ex.Message);
                // Subscribers get the exception text; the method itself returns false rather than
                // throwing.
                ConnectionFailed?.Invoke(this, false, ex.Message);

                IsConnected = false;
                IsBusy = false;

                return false;
            }
        }
        /// <summary>
        /// Set this to true before Disconnect so the resulting close is not reported through
        /// ConnectionFailed.
        /// </summary>
        public bool IsDisconecting = false;
        /// <summary>
        /// Requires a prior ConnectAsync that built the connection.
        /// </summary>
        public async Task Disconnect()
        {
            await connection.StopAsync();
        }

        /// <summary>
        /// Connects using the default hub name derived from prj, logging before and after when
        /// DoProcessLog is set.
        /// </summary>
        public async Task<bool> ConnectToLiveService(string prj)
        {
            try
            {
                if (DoProcessLog) AddToProcessLog("Started ConnectToLiveService");
                var rslt = await ConnectAsync(prj);
                if (DoProcessLog) AddToProcessLog("GoTConnectAsync " + rslt.ToString());
                return rslt;
            }
            catch (Exception ex)
            {
                if (DoProcessLog) AddToProcessLog(ex.Message);

                LastError = ex.Message;
                return false;
            }


        }

        /// <summary>
        /// Returns null for an empty project id or a failed request; exceptions, including a
        /// missing client, propagate to the caller.
        /// </summary>
        public async Task<List<galretiaGoHubUser>> GetActiveGoLiveUsers(string ProjectId)
        {
            List<galretiaGoHubUser> usrs = null;
            Uri url;
            if (!string.IsNullOrEmpty(ProjectId))
            {
                url = new Uri(galretiaAPIMappings.GetCurrentGoLiveUsersUrl + "?ProjectId=" + ProjectId);
            }
            else
            {
                return null;
            }


            var response = await client.GetAsync(url);

            if (response.IsSuccessStatusCode)
            {
                var detailsJson = await response.Content.ReadAsStringAsync();

                var options = new System.Text.Json.JsonSerializerOptions();
                options.PropertyNameCaseInsensitive = true;
                usrs = JsonSerializer.Deserialize<List<galretiaGoHubUser>>(detailsJson, options);


            }
            return usrs;
        }

        /// <summary>
        /// Same pattern as GetActiveGoLiveUsers against the all-staff endpoint.
        /// </summary>
        public async Task<List<galretiaGoHubUser>> GetAllProjectStaffGoLiveUsers(string ProjectId)
        {
            List<galretiaGoHubUser> usrs = null;
            Uri url;
            if (!string.IsNullOrEmpty(ProjectId))
            {
                url = new Uri(galretiaAPIMappings.GetAllStaffHubUserssUrl + "?ProjectId=" + ProjectId);
            }
            else
            {
                return null;
            }


            var response = await client.GetAsync(url);

            if (response.IsSuccessStatusCode)
            {
                var detailsJson = await response.Content.ReadAsStringAsync();

                var options = new System.Text.Json.JsonSerializerOptions();
                options.PropertyNameCaseInsensitive = true;
                usrs = JsonSerializer.Deserialize<List<galretiaGoHubUser>>(detailsJson, options);


            }
            return usrs;
        }
        public async Task<List<galretiaGoMessage>> GetOfficeMessageHistory(string ProjectId, DateTime dte)
        {
            // Dates more than ten years old, such as default(DateTime), are replaced by this time
            // yesterday.
            if (dte.Date < DateTime.Now.AddYears(-10))
            {
                // just take yesterday onwards
                dte = DateTime.Now.AddDays(-1.0);
            }
            List<galretiaGoMessage> msgs = null;
            Uri url;
            if (!string.IsNullOrEmpty(ProjectId))
            {
                // Only the date part is sent, formatted as yyyy-MM-dd, with Option fixed to
                // officelist.
                url = new Uri($"{galretiaAPIMappings.GetMessageHistoryForUserType}?ProjectId={ProjectId}&StartDate={dte.Date.ToString("yyyy-MM-dd")}&Option=officelist");
            }
            else
            {
                return null;
            }


            var response = await client.GetAsync(url);

            if (response.IsSuccessStatusCode)
            {
                // Shares the flag with GetCachedMessages, so either success marks cached messages
                // as downloaded.
                DownloadedCachedMessages = true;

                var msgsjson = await response.Content.ReadAsStringAsync();

                var options = new System.Text.Json.JsonSerializerOptions();
                options.PropertyNameCaseInsensitive = true;
                msgs = JsonSerializer.Deserialize<List<galretiaGoMessage>>(msgsjson, options);


            }
            return msgs;
        }
        /// <summary>
        /// Queries the group-cache endpoint without a GroupName parameter.
        /// </summary>
        public async Task<List<galretiaGoMessage>> GetCachedMessages(string ProjectId)
        {
            List<galretiaGoMessage> msgs = null;
            Uri url;
            if (!string.IsNullOrEmpty(ProjectId))
            {
                url = new Uri(galretiaAPIMappings.GetCachedMessagesForGroupUrl + "?ProjectId=" + ProjectId);
            }
            else
            {
                return null;
            }


            var response = await client.GetAsync(url);

            if (response.IsSuccessStatusCode)
            {
                DownloadedCachedMessages = true;

                var msgsjson = await response.Content.ReadAsStringAsync();

                var options = new System.Text.Json.JsonSerializerOptions();
                options.PropertyNameCaseInsensitive = true;
                msgs = JsonSerializer.Deserialize<List<galretiaGoMessage>>(msgsjson, options);


            }
            return msgs;
        }

        /// <summary>
        /// An empty group name falls back to "Office".
        /// </summary>
        public async Task<List<galretiaGoMessage>> GetGroupCachedMessages(string ProjectId, string GroupName)
        {
            List<galretiaGoMessage> msgs = null;
            if(string.IsNullOrEmpty(GroupName))
            {
                GroupName = "Office";
            }
            Uri url;
            if (!string.IsNullOrEmpty(ProjectId))
            {
                url = new Uri($"{galretiaAPIMappings.GetCachedMessagesForGroupUrl}?ProjectId={ProjectId}&GroupName={GroupName}");
            }
            else
            {
                return null;
            }


            var response = await client.GetAsync(url);

            if (response.IsSuccessStatusCode)
            {
                // Tracked separately from DownloadedCachedMessages.
                DownloadedGroupCachedMessages = true;

                var msgsjson = await response.Content.ReadAsStringAsync();

                var options = new System.Text.Json.JsonSerializerOptions();
                options.PropertyNameCaseInsensitive = true;
                msgs = JsonSerializer.Deserialize<List<galretiaGoMessage>>(msgsjson, options);


            }
            return msgs;
        }

        /// <summary>
        /// Clears one named message when MessageName is given, otherwise the whole group cache;
        /// returns false for an empty project id or a non-success status.
        /// </summary>
        public async Task<bool> ClearGroupCachedMessages(string ProjectId, string GroupName, string MessageName)
        {
            if (string.IsNullOrEmpty(GroupName))
            {
                GroupName = "Office";
            }

            Uri url;
            if (!string.IsNullOrEmpty(ProjectId))
            {
                if(!string.IsNullOrEmpty(MessageName))
                {
                    url = new Uri($"{galretiaAPIMappings.ClearCachedMessagesForGroupUrl}?ProjectId={ProjectId}&GroupName={GroupName}&MessageName={MessageName}");

                }
                else
                {
                    url = new Uri($"{galretiaAPIMappings.ClearCachedMessagesForGroupUrl}?ProjectId={ProjectId}&GroupName={GroupName}");

                }

            }
            else
            {
                return false;
            }


            // The clear request is sent as a GET, and the response body is not read.
            var response = await client.GetAsync(url);

            if (response.IsSuccessStatusCode)
            {

                return true;

            }
            return false;
        }

 

        /// <summary>
        /// Handles every close: both branches reset IsConnected and IsBusy, but only an unrequested
        /// close raises ConnectionFailed.
        /// </summary>
        private Task Connection_Closed(Exception arg)
        {
            if(IsDisconecting)
            {
                IsConnected = false;
                IsBusy = false;
                return Task.CompletedTask;
            }
            // arg is null for a close without error, in which case the message passed on is null.
            ConnectionFailed?.Invoke(this, false, arg?.Message);
            IsConnected = false;
            IsBusy = false;
            return Task.CompletedTask;
        }
        /// <summary>
        /// Set by the history and cache fetches on success and never reset inside this class.
        /// </summary>
        public bool DownloadedCachedMessages { get; set; } = false;
        public bool DownloadedGroupCachedMessages { get; set; } = false;

    }

}
