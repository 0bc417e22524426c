/*
 * Reports whether any download mirror answers a HEAD request, and supplies the HttpClient factory
 * that the key-check client also uses. CreateClient widens the process-wide TLS setting and
 * attaches the system proxy before building a client with the given timeout. A shared five-second
 * client is built once, when the class is first used, and Ping walks the mirror list with it,
 * stopping at the first success.
 */
using System;
using System.Net;
using System.Net.Http;
using System.Threading;
using System.Threading.Tasks;

namespace GameLoader
{
    /// <summary>
    /// Доступность CDN / сервера обновлений.
    /// </summary>
    internal static class DravonixCdn
    {
        /// <summary>
        /// Tried in this order; the first host that answers with a success status ends the check.
        /// </summary>
        private static readonly string[] Hosts = new string[]
        {
            "https://cdn-a.example/loader.dll",
            "https://cdn-b.example/loader.dll"
        };

        internal static HttpClient CreateClient(TimeSpan timeout)
        {
            try
            {
                // The new flags are ORed into ServicePointManager.SecurityProtocol, which affects
                // every connection in the process, so protocols that were already enabled stay
                // enabled.
                SecurityProtocolType supported = SecurityProtocolType.Tls12 | SecurityProtocolType.Tls13;
                ServicePointManager.SecurityProtocol = ServicePointManager.SecurityProtocol | supported;
            }
            catch
            {
                // If the runtime rejects TLS 1.3, only TLS 1.2 is added; a failure here is ignored
                // and the client is still built.
                try
                {
                    ServicePointManager.SecurityProtocol = ServicePointManager.SecurityProtocol
                        | SecurityProtocolType.Tls12;
                }
                catch
                {
                }
            }
            HttpClientHandler handler = new HttpClientHandler();
            handler.UseProxy = true;
            try
            {
                // Uses the system proxy with the current user's default credentials so that
                // requests can pass an authenticating proxy; if this throws, the handler keeps its
                // default proxy settings.
                IWebProxy proxy = WebRequest.GetSystemWebProxy();
                proxy.Credentials = CredentialCache.DefaultCredentials;
                handler.Proxy = proxy;
            }
            catch
            {
            }
            return new HttpClient(handler) { Timeout = timeout };
        }

        private static readonly HttpClient Http = CreateClient(TimeSpan.FromSeconds(5));

        /// <summary>True если хотя бы один хост отвечает (HEAD loader.dll).</summary>
        public static async Task<bool> Ping()
        {
            foreach (string host in Hosts)
            {
                // Any failure, a timeout included, moves on to the next host.
                try
                {
                    using (HttpRequestMessage req = new HttpRequestMessage(HttpMethod.Head, host))
                    {
                        req.Headers.TryAddWithoutValidation("User-Agent", "HiddenLoader/1.0");
                        // Adds a five-second token to the client timeout; ResponseHeadersRead lets
                        // the call finish as soon as the headers arrive, without reading a body.
                        using (CancellationTokenSource cts = new CancellationTokenSource(5000))
                        using (HttpResponseMessage resp = await Http.SendAsync(
                            req, HttpCompletionOption.ResponseHeadersRead, cts.Token))
                        {
                            if (resp.IsSuccessStatusCode)
                                return true;
                        }
                    }
                }
                catch
                {
                }
            }
            // Reached when every host failed or returned a non-success status.
            return false;
        }
    }
}
