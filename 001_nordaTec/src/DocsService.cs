/*
 * Holds the bearer token and proxy settings used to build an authorised HttpClient, plus a data
 * holder for the bytes, name, type and outcome of a file download. Client construction goes
 * through galretiaClientFactory, so proxy handling is the same as for the rest of the service.
 */
using ctxCore.Models;

using System.Net.Http.Headers;

namespace nordaTec
{
    public class DocsService 
    {

        public galretiaProxy AppProxy = null;
        public string ErrorString { get; set; }
        
        public bool UserCancelled { get; set; }
        public string ProjId = "";
        public string UserToken = "";
        public DocsService(string token, galretiaProxy proxy)
        {
            AppProxy = proxy;
            UserToken = token;
        }
        private HttpClient BuildPostClient()
        {
            try
            {
                var factory = new galretiaClientFactory(AppProxy);
                var client = factory.GetHttpClient();

                // Every request from the returned client carries the token given to the
                // constructor; on any exception the message goes to ErrorString and null is
                // returned.
                client.DefaultRequestHeaders.Authorization = new AuthenticationHeaderValue("Bearer", UserToken);
                return client;
            }
            catch (Exception ex)
            {
                ErrorString = ex.Message;
                return null;
            }
        }

    }
    /// <summary>
    /// Plain result holder; Success and ErrorMessage let a caller tell a failed download from an
    /// empty one.
    /// </summary>
    public class galretiaByteDownload
    {
        public byte[] FileBytes { get; set; }
        public string FileName { get; set; } = "";
        public bool Success { get; set; }
        public string ContentType { get; set; } = "";
        public string FileExtension { get; set; } = "";

        public string ErrorMessage { get; set; } = "";

    }
}
