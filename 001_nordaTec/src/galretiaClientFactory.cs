/*
 * Creates one HttpClient per factory instance, routed through an authenticated web proxy when
 * proxy settings are supplied and direct otherwise. Through IMsalHttpClientFactory, MSAL can reuse
 * the same client as the rest of the code.
 */
using ctxCore.Models;
using Microsoft.IdentityModel.Tokens;
using System;
using System.Net;
using Microsoft.Identity.Client;

namespace nordaTec
{
    public class galretiaClientFactory : IMsalHttpClientFactory
    {
        public galretiaProxy MyProxy { get; set; }
        public HttpClient TheClient { get; set; }
        public galretiaClientFactory(galretiaProxy p)
        {
            MyProxy = p;
            if (MyProxy != null)
            {
                WebProxy proxyInfo = new WebProxy
                {
                    Address = new Uri($"{MyProxy.ServerURL}:{MyProxy.ServerPort}"),
                    UseDefaultCredentials = false,
                    Credentials = new NetworkCredential(MyProxy.ProxyUserName, MyProxy.Password)
                };
                HttpClientHandler httpClientHandler = new HttpClientHandler
                {
                    Proxy = proxyInfo
                };

                // The true argument makes the client dispose the handler along with itself.
                TheClient = new HttpClient(httpClientHandler, true);

            }
            else
            {
                TheClient = new HttpClient();

            }
        }
        public HttpClient GetHttpClient()
        {
            // Returns the same instance on every call, so headers added by one caller are seen by
            // all.
            return TheClient;
        }
    }

}
