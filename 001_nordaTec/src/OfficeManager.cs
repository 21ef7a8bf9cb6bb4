/*
 * Wraps a Microsoft Graph client for one signed-in user. ConnectToGraph builds that client through
 * an auth service backed by a token cache file under CachePath, and the other Graph calls depend
 * on it having succeeded. Mail is sent by converting System.Net.Mail messages into Graph messages
 * and posting them to the user's mailbox or to a shared mailbox; messages that fail are kept in
 * FailedMail. Shared files are fetched by turning a sharing URL into a Graph share id. The public
 * Graph methods catch their exceptions, append a message to MyErrors and signal failure with
 * false, 0, an empty string or null.
 */
using ctxCore.Models;
using System;
using System.Collections.Generic;
using System.IO;
using System.Net.Http;
using System.Net.Mail;
using System.Text;
using System.Threading.Tasks;
using Microsoft.Graph;
using Microsoft.Identity.Client;

namespace nordaTec
{
    public class OfficeManager 
    {
        /// <summary>
        /// Created lazily by AddError. Null means no error has been recorded since the last
        /// ClearErrors.
        /// </summary>
        public List<String> MyErrors { get; private set; }
        public bool UserCancelled { get; set; }
        /// <summary>
        /// These settings are read only when ConnectToGraph builds the auth service, so changing
        /// them takes effect on the next connect.
        /// </summary>
        public string OfficeClientId { get; set; } = "";
        public string OfficeTennant { get; set; } = "";
        public string[] OfficeScopes { get; set; }
        public string CachePath { get; set; } = "";
       

        public HttpClient OfficeClient { get; private set; }
        public GraphServiceClient GraphClient { get; private set; }

        public ctxCore.Models.ctxProxy AppProxy { get; set; }

        /// <summary>
        /// The authority host is read once, from the ctxOfficeInstance setting, when the object is
        /// created; the literal is the fallback.
        /// </summary>
        public string OfficeInstance { get; set; } = ctxAPIMappings.ReadSetting("ctxOfficeInstance", "https://login.microsoftonline.com/");
      
        /// <summary>
        /// Null until a send hits a Graph error. Each SendEmails or SendSharedEmails call resets
        /// it, so it only holds failures from the latest batch.
        /// </summary>
        public List<MailMessage> FailedMail { get; private set; } = null;
        public long FailedMailCount
        {
            get { 
                if (FailedMail == null) return 0; else return FailedMail.Count;
            }
        }

       
      
      
        private IPublicClientApplication PCA = null;

        public OfficeManager( galretiaProxy proxy)
        {
            AppProxy = proxy;
        }
        /// <summary>
        /// Deletes the token cache file and drops the Graph client, so later Graph calls see no
        /// client until ConnectToGraph runs again. The file name must match the one ConnectToGraph
        /// passes to the auth service. With an empty CachePath the path becomes
        /// '\ctxOffice.msalcache.bin3', which is rooted at the current drive.
        /// </summary>
        public bool Disconnect()
        {
            try
            {
                var file = CachePath + @"\ctxOffice.msalcache.bin3";
                if (!string.IsNullOrWhiteSpace(file) && System.IO.File.Exists(file)) System.IO.File.Delete(file);
                
                if (GraphClient !=null)
                {
                    GraphClient = null;
                }
              return true;
            }
            catch (Exception Ex)
            {
                AddError(Ex.Message + " in Disconnect");
                return false;
            }
        }
        /// <summary>
        /// Builds an OfficeAuthService from the client id, tenant, scopes, cache file, proxy and
        /// OfficeInstance host, then keeps the Graph client it returns. Returns false when no
        /// client comes back or when the call throws.
        /// </summary>
        public async Task<bool> ConnectToGraph()
        {
            try
            {
                var file = this.CachePath + @"\ctxOffice.msalcache.bin3";
                bool ok = true;
                OfficeAuthService aut = new OfficeAuthService(this.OfficeClientId, this.OfficeTennant, this.OfficeScopes, file, this.AppProxy) { Instance = this.OfficeInstance };
                this.GraphClient = await aut.GetServiceClient();
                if (this.GraphClient == null)  ok = false; 

                return ok;
            }
            catch (Exception Ex)
            {
                AddError(Ex.Message + " in ConnectToGraph");
                return false;
            }
        }
        /// <summary>
        /// Turns a sharing URL into a share id for the Graph Shares lookup. The URL's UTF-8 bytes
        /// become base64, the '=' padding is trimmed, '/' becomes '_' and '+' becomes '-', and 'u!'
        /// goes in front. For example 'ab' encodes to 'YWI=' and so gives 'u!YWI'.
        /// </summary>
        private static string UrlToSharingToken(string inputUrl)
        {
            var base64 = Convert.ToBase64String(Encoding.UTF8.GetBytes(inputUrl));
            // base64 is not safe for URLs, so we need to make a few changes
            return "u!" + base64.TrimEnd('=').Replace('/', '_').Replace('+', '-');
        }
        /// <summary>
        /// Resolves the sharing URL to a drive item, then streams that item's content into memory
        /// by its parent drive id and item id. Returns null when there is no client, when no item
        /// comes back, or on any exception. For an item with no File facet, such as a folder, it
        /// returns a result whose fields were never set.
        /// </summary>
        public async Task<galretiaByteDownload> DownloadFileBytes(string url)
        {
            try
            {
                if (this.GraphClient == null) return null;

                galretiaByteDownload dl = new galretiaByteDownload();
                byte[] buffer = null;
                var sharingId = UrlToSharingToken(url);
                if (!string.IsNullOrWhiteSpace(sharingId))
                {
                    var drv = await this.GraphClient.Shares[sharingId].DriveItem.GetAsync();
                    // A missing share yields null rather than a failed result, so callers must
                    // check for null as well as Success.
                    if (drv == null) return null;
                    if (drv.File != null)
                    {
                        var stream = await this.GraphClient.Drives[drv.ParentReference.DriveId].Items[drv.Id].Content.GetAsync();
                        using (MemoryStream ms = new MemoryStream())
                        {
                            // The whole download is copied synchronously into memory before the
                            // result is filled.
                            stream.CopyTo(ms);
                            buffer = ms.ToArray();
                        }
                        if (buffer != null)
                        {
                            dl.FileBytes = buffer;
                            dl.FileName = drv.Name;
                            dl.ContentType = drv.File.MimeType;
                            // The extension keeps its dot and starts at the last dot:
                            // 'report.v2.pdf' gives '.pdf', and a name with no dot gives ''.
                            var dot = drv.Name.LastIndexOf(".");
                            dl.FileExtension = dot >= 0 ? drv.Name.Substring(dot) : "";
                            dl.Success = true;
                            dl.ErrorMessage = "";
                            
                        }
                        else
                        {
                            dl.Success = false;
                            dl.ErrorMessage = "File not found";
                        }
                    }
                    return dl;
                }
                else return null;
            }
            catch (Exception Ex)
            {
                AddError(Ex.Message + " in DownloadFileBytes");
                return null;
            }
        }
        /// <summary>
        /// Reads the signed-in user's profile from /me and returns its display name. Returns ''
        /// when there is no client, no profile or an error.
        /// </summary>
        public async Task<string> GetUsersName()
        {
            try
            {
                if (this.GraphClient == null) return "";
                var result = await this.GraphClient.Me.GetAsync();
                if (result != null) return result.DisplayName;
                else return "";
            }
            catch (Exception Ex)
            {
                AddError(Ex.Message + " in GetUsersName");
                return "";
            }
        }
        /// <summary>
        /// Same /me lookup as GetUsersName, but returns the Mail property of the profile.
        /// </summary>
        public async Task<string> GetUsersEmail()
        {
            try
            {
                if (this.GraphClient == null) return "";
                var result = await this.GraphClient.Me.GetAsync();
                if (result != null) return result.Mail;
                else return "";
            }
            catch (Exception Ex)
            {
                AddError(Ex.Message + " in GetUsersName");
                return "";
            }
        }
        /// <summary>
        /// Sends a fixed plain-text message to toAdd, with one fixed CC address, from the signed-in
        /// mailbox; it is not saved to Sent Items. There is no client check, so without
        /// ConnectToGraph the call throws and the catch returns false.
        /// </summary>
        public async Task<bool> SendTestEmail(string toAdd)
        {
            try
            {
                var requestBody = new Microsoft.Graph.Me.SendMail.SendMailPostRequestBody
                {
                    Message = new Microsoft.Graph.Models.Message
                    {
                        Subject = "Message sent via nordaTec and MS365",
                        Body = new Microsoft.Graph.Models.ItemBody
                        {
                            ContentType = Microsoft.Graph.Models.BodyType.Text,
                            Content = "Here is the message.",
                        },
                        ToRecipients = new List<Microsoft.Graph.Models.Recipient>
                            {
                                new Microsoft.Graph.Models.Recipient
                                {
                                    EmailAddress = new Microsoft.Graph.Models.EmailAddress
                                    {
                                        Address=toAdd,
                                    },
                                },
                            },
                        CcRecipients = new List<Microsoft.Graph.Models.Recipient>
                            {
                                new Microsoft.Graph.Models.Recipient
                                {
                                    EmailAddress = new Microsoft.Graph.Models.EmailAddress
                                    {
                                        Address = "cc.recipient@mail.example",
                                    },
                                },
                            },
                    },
                    SaveToSentItems = false,
                };

                // To initialize your graphClient, see https://learn.microsoft.com/en-us/graph/sdks/create-client?from=snippets&tabs=csharp
                await this.GraphClient.Me.SendMail.PostAsync(requestBody);
                return true;
            }
            catch (Exception Ex)
            {
                AddError(Ex.Message + " in SendTestEmail");
                return false;
            }
        }
        /// <summary>
        /// Copies the subject, the body, and the To, CC and Reply-To addresses (each with its
        /// display name) into a Graph message, and the body type follows IsBodyHtml. From is not
        /// copied, so the sender is whichever mailbox the message is posted to. Returns null if
        /// anything throws, and the send methods pass that null on as the message.
        /// </summary>
        Microsoft.Graph.Models.Message ConvertMailMessage(MailMessage m)
        {
            try
            {
                var msg = new Microsoft.Graph.Models.Message();
                msg.Subject = m.Subject;
                if (m.IsBodyHtml)
                {
                    msg.Body = new Microsoft.Graph.Models.ItemBody();
                    msg.Body.ContentType = Microsoft.Graph.Models.BodyType.Html;
                    msg.Body.Content = m.Body;
                }
                else
                {
                    msg.Body = new Microsoft.Graph.Models.ItemBody();
                    msg.Body.ContentType = Microsoft.Graph.Models.BodyType.Text;
                    msg.Body.Content = m.Body;
                }
                msg.ToRecipients = new List<Microsoft.Graph.Models.Recipient>();
                foreach (MailAddress a in m.To)
                {
                    Microsoft.Graph.Models.Recipient t = new Microsoft.Graph.Models.Recipient();
                    t.EmailAddress = new Microsoft.Graph.Models.EmailAddress();
                    t.EmailAddress.Address = a.Address;
                    t.EmailAddress.Name = a.DisplayName;
                    msg.ToRecipients.Add(t);
                }
                // MailMessage always supplies these collections, so the CC, Reply-To and
                // attachment lists are always created, even when empty.
                if (m.CC !=null)
                {
                    msg.CcRecipients = new List<Microsoft.Graph.Models.Recipient>();
                    foreach (MailAddress a in m.CC)
                    {
                        Microsoft.Graph.Models.Recipient t = new Microsoft.Graph.Models.Recipient();
                        t.EmailAddress = new Microsoft.Graph.Models.EmailAddress();
                        t.EmailAddress.Address = a.Address;
                        t.EmailAddress.Name = a.DisplayName;
                        msg.CcRecipients.Add(t);
                    }
                }
                if (m.ReplyToList != null)
                {
                    msg.ReplyTo = new List<Microsoft.Graph.Models.Recipient>();
                    foreach (MailAddress a in m.ReplyToList)
                    {
                        Microsoft.Graph.Models.Recipient t = new Microsoft.Graph.Models.Recipient();
                        t.EmailAddress = new Microsoft.Graph.Models.EmailAddress();
                        t.EmailAddress.Address = a.Address;
                        t.EmailAddress.Name = a.DisplayName;
                        msg.ReplyTo.Add(t);
                    }
                }
                if (m.Attachments != null)
                {
                    msg.Attachments = new List<Microsoft.Graph.Models.Attachment>();

                    // Every attachment is sent as an inline file attachment. Its stream is read
                    // from its current position into memory, base64-encoded into contentBytes, and
                    // its name is reused as contentId. OdataType makes the plain Attachment
                    // serialize as a fileAttachment.
                    foreach (System.Net.Mail.Attachment att in m.Attachments)
                    {
                        var vMailAttachment = new Microsoft.Graph.Models.Attachment();
                        vMailAttachment.Name = att.Name;
                        vMailAttachment.ContentType = att.ContentType.ToString();
                        vMailAttachment.IsInline = true;
                        vMailAttachment.OdataType = "microsoft.graph.fileAttachment";
                        using (var ms = new MemoryStream())
                        {
                            att.ContentStream.CopyTo(ms);
                            var bytes = ms.ToArray();
                            String fileContent = Convert.ToBase64String(bytes);

                            vMailAttachment.AdditionalData = new Dictionary<string, object>();
                            vMailAttachment.AdditionalData.Add("contentBytes", fileContent);
                            vMailAttachment.AdditionalData.Add("contentId", att.Name);
                        }

                        msg.Attachments.Add(vMailAttachment);

                    }
                }


                return msg;
            }
            catch (Exception Ex)
            {
                AddError(Ex.Message + " in ConvertMailMessage");
                return null;
            }
        }
        /// <summary>
        /// True only when a /me request made with the current client returns a user; any failure
        /// gives false.
        /// </summary>
        public async Task<bool> ValidateUserConnectionSimple()
        {
            try
            {
                if (this.GraphClient == null) return false;
                var ver = await this.GraphClient.Me.GetAsync();
                if (ver == null) return false;
                else return true;
            }
            catch (Exception Ex)
            {
                AddError(Ex.Message + " in ValidateUserConnection");
                return false;
            }
        }
        /// <summary>
        /// Sends each message separately from the signed-in user's mailbox and returns how many
        /// succeeded. A Graph error (ODataError) is recorded per message in FailedMail and the loop
        /// goes on. Any other exception ends the batch and returns 0, even if some messages had
        /// already gone out.
        /// </summary>
        public async Task<long> SendEmails(List<MailMessage> mails, bool SaveToSent)
        {
            try
            {
                // Reset before the null checks, so an empty or null batch also clears failures
                // left over from the previous batch.
                this.FailedMail = null;
                if (mails == null) return 0;
                if (mails.Count < 1) return 0;
                long sent = 0;
                foreach (MailMessage m in mails)
                {
                    var requestBody = new Microsoft.Graph.Me.SendMail.SendMailPostRequestBody
                    {
                        Message = ConvertMailMessage(m),
                        SaveToSentItems = SaveToSent,
                    };
                    try
                    {
                        // Only Graph service errors are caught per message. A null GraphClient
                        // throws a different exception, which reaches the outer catch and returns
                        // 0.
                        await this.GraphClient.Me.SendMail.PostAsync(requestBody);
                        // When the loop completes, sent plus FailedMailCount equals mails.Count: 5
                        // messages with 2 Graph errors return 3 and leave 2 in FailedMail.
                        sent++;
                    }
                    catch (Microsoft.Graph.Models.ODataErrors.ODataError)
                    {
                        if (this.FailedMail == null) this.FailedMail = new List<MailMessage>();   
                        this.FailedMail.Add(m);
                    }
                    
                }
                return sent;
            }
            catch (Exception Ex)
            {
                AddError(Ex.Message + " in SendEmails");
                return 0;
            }
        }
        /// <summary>
        /// Follows the same batch rules as SendEmails: FailedMail is reset, Graph errors are
        /// collected per message while the loop goes on, and any other exception returns 0. Each
        /// message is posted to the mailbox addressed by sharedEmail instead of /me.
        /// </summary>
        public async Task<long> SendSharedEmails(List<MailMessage> mails, bool SaveToSent, string sharedName , string sharedEmail)
        {
            try
            {
                this.FailedMail = null;
                if (mails == null) return 0;
                if (mails.Count < 1) return 0;
                long sent = 0;
                foreach (MailMessage m in mails)
                {
                    var msg = ConvertMailMessage(m);
                    var requestBody = new Microsoft.Graph.Users.Item.SendMail.SendMailPostRequestBody
                    {
                        Message = msg,
                        SaveToSentItems = SaveToSent,
                    };
                    try
                    {

                      
                        await this.GraphClient.Users[sharedEmail].SendMail.PostAsync(requestBody);
                        sent++;
                    }
                    catch (Microsoft.Graph.Models.ODataErrors.ODataError)
                    {
                        if (this.FailedMail == null) this.FailedMail = new List<MailMessage>();
                        this.FailedMail.Add(m);
                    }

                }
                return sent;
            }
            catch (Exception Ex)
            {
                AddError(Ex.Message + " in SendEmails");
                return 0;
            }
        }
        private void AddLotsOfErrors(List<String> errs)
        {
            try
            {
                if (MyErrors == null) MyErrors = errs;
                else
                {
                    foreach (string s in errs) MyErrors.Add(s);
                }
            }
            catch (Exception)
            {
                throw;
            }
        }

        private void AddError(string oops)
        {
            try
            {
                if (MyErrors == null) MyErrors = new List<string>();
                MyErrors.Add(oops);

            }
            catch (Exception)
            {
                throw;
            }
        }
        public int ErrorCount()
        {
            if (MyErrors == null) return 0;
            return MyErrors.Count;
        }
        /// <summary>
        /// Sets the list to null rather than emptying it. A list obtained from MyErrors before the
        /// call keeps its entries, and the next AddError starts a new list.
        /// </summary>
        public void ClearErrors()
        {
            MyErrors = null;
        }

    }
}
