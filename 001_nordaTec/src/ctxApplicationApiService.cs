using ctxCore.Models;

namespace nordaTec
{
    /// <summary>
    /// The web API client of one open project: the connection service with the project, the
    /// signed-in user's token and the proxy set at construction.
    /// </summary>
    public class ctxApplicationApiService : GetConnectionsService
    {
        public string ProjectId { get; set; }

        public ctxApplicationApiService(string projectId, string token, ctxProxy proxy)
        {
            ProjectId = projectId;
            Token = token;
            AppProxy = proxy;
        }

        /// <summary>
        /// The QuickBooks Online app settings stored under the configuration id.
        /// </summary>
        public Task<QBOConfig> GetQuickBooksConfig(string configId) => GetQBOConfig(configId);
    }
}
