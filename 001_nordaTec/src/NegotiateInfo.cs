/*
 * Holds a negotiate URL and an access token, and splits the URL into three parts: the address
 * without its query, the query without its leading '?', and the value after the first '='.
 */
using System;
using Microsoft.AspNetCore.SignalR.Client;
using Newtonsoft.Json;

namespace nordaTec
{
    public class NegotiateInfo
    {
        public Uri Url { get; set; }
        public string UrlWithoutQuery
        {
            get
            {
                if (Url == null) return string.Empty;
                else
                {
                    // Cuts PathAndQuery at the first '?', so a query is expected. For example
                    // '/app/negotiate?hub=chat' gives '/app/negotiate'. Url.Host carries no port,
                    // so any port is dropped.
                    var shorty = Url.PathAndQuery.Substring(0, Url.PathAndQuery.IndexOf("?"));
                    return Url.Scheme + "://" + Url.Host + shorty;
                }
            }
        }
        public string Query
        {
            get
            {
                if (Url == null) return string.Empty;
                else
                {
                    return Url.Query.Substring(1);
                }
            }
        }
        public string HubName
        {

            get
            {
                if (Url == null) return string.Empty;
                else
                {
                    var str1 = Url.Query.Split(new Char[] { '=' });
                    return str1[1];
                }
            }

        }
        public string AccessToken { get; set; }
    }

}
