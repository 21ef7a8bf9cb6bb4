// Stands in for the package Microsoft.Identity.Client.Desktop (not served by NuGet here): its one
// call, WithWindowsEmbeddedBrowserSupport(). There is no Windows embedded browser under Mono, so
// the builder is handed back as it is and MSAL signs in through its own (system) browser flow.
namespace Microsoft.Identity.Client.Desktop
{
    public static class DesktopExtensions
    {
        public static PublicClientApplicationBuilder WithWindowsEmbeddedBrowserSupport(this PublicClientApplicationBuilder builder)
        {
            return builder;
        }
    }
}
