// Stands in for the package Microsoft.Identity.Client.Desktop (not served by NuGet here): its one
// call, WithWindowsEmbeddedBrowserSupport(), which gives MSAL an embedded web view for interactive
// sign-in. Mono's WebBrowser renders nothing, so this web view is a small WinForms dialog
// (SignInDialog.cs) that shows the sign-in page's form fields and buttons, posts them back, and
// hands MSAL the redirect that carries the code. As the real package does, it is plugged into the
// builder's configuration as the web UI factory (MSAL keeps that member internal: reached here by
// reflection, the factory interface answered through a RealProxy).
using System;
using System.Linq.Expressions;
using System.Reflection;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;

namespace Microsoft.Identity.Client.Desktop
{
    public static class DesktopExtensions
    {
        const BindingFlags Any = BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance;

        public static PublicClientApplicationBuilder WithWindowsEmbeddedBrowserSupport(this PublicClientApplicationBuilder builder)
        {
            var msal = typeof(PublicClientApplicationBuilder).Assembly;
            var factoryType = msal.GetType("Microsoft.Identity.Client.UI.IWebUIFactory", true);
            var webUi = Activator.CreateInstance(msal.GetType("Microsoft.Identity.Client.UI.CustomWebUiHandler", true), Any, null,
                                                 new object[] { new SignInWebUi() }, null);
            var factory = new WebUiFactory(factoryType, webUi).GetTransparentProxy();
            var config = typeof(PublicClientApplicationBuilder).GetProperty("Config", Any).GetValue(builder);
            var creator = Expression.Lambda(typeof(Func<>).MakeGenericType(factoryType), Expression.Constant(factory, factoryType)).Compile();
            config.GetType().GetProperty("WebUiFactoryCreator", Any).SetValue(config, creator);
            return builder;
        }

        /// <summary>MSAL's web UI factory: an embedded web view is there, and every dialog it asks for is
        /// the sign-in dialog.</summary>
        class WebUiFactory : RealProxy
        {
            readonly object webUi;

            public WebUiFactory(Type factoryType, object webUi) : base(factoryType) { this.webUi = webUi; }

            public override IMessage Invoke(IMessage msg)
            {
                var call = (IMethodCallMessage)msg;
                object result = call.MethodName == "CreateAuthenticationDialog" ? webUi : (object)true;
                return new ReturnMessage(result, null, 0, call.LogicalCallContext, call);
            }
        }
    }
}
