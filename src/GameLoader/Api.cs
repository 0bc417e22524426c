/*
 * Sends JSON requests for a key-licensed service to a list of edge servers, holding the session
 * token and licence key for each instance. Before each request it pings every configured server at
 * once and makes the first to answer the active server. The active index, the chosen flag and
 * their lock are static, so all instances share one server. A request tries the active server a
 * few times, using the proxy-free client last, then moves on to the next server. Authenticated
 * calls need Authenticate to have succeeded first; on a 401 they sign in again with the stored key
 * and repeat the request once.
 */
using System;
using System.Collections.Generic;
using System.Net.Http;
using System.Text;
using System.Threading.Tasks;

namespace GameLoader
{
    class Api
    {
        /// <summary>
        /// Shared by all instances and by the server race, and used for every attempt except the
        /// last one against each server.
        /// </summary>
        static readonly HttpClient Http = Net.Create(true);
        // HttpClient without system proxy — fallback on the last attempt against a server.
        static readonly HttpClient HttpDirect = Net.Create(false);
        // Active edge server — race winner first, then rotated on network errors.
        static int activeServer = 0;
        /// <summary>
        /// Set once a race winner is stored and cleared by AdvanceServer, so the next Send runs the
        /// race again.
        /// </summary>
        static bool serverChosen = false;
        static readonly object serverLock = new object();

        /// <summary>
        /// Both are set only after a successful sign-in; the key is kept so a 401 can trigger a new
        /// sign-in without the user.
        /// </summary>
        string token, key;

        /// <summary>
        /// Without a token, AuthedRequest throws before sending anything; the shared server choice
        /// is left as it is.
        /// </summary>
        public void Clear() { token = null; key = null; }

        // One HTTP request with up to 3 attempts per server; headersOnly returns as soon
        // as the response headers have arrived.
        async Task<HttpResponseMessage> Send(string method, string path, object body, bool auth,
                                             int timeoutMs, bool headersOnly)
        { return await Send(method, path, body, auth, timeoutMs, headersOnly, 3); }

        static string CurrentServer()
        {
            int s;
            lock (serverLock) { s = activeServer; }
            return Config.Servers[s % Config.Servers.Length];
        }

        static void AdvanceServer(int lastKnown)
        {
            lock (serverLock)
            {
                // The index moves only if no other caller has moved it past lastKnown, so two
                // requests failing on the same server advance it one step, not two. With three
                // servers and index 2, it becomes (2+1)%3 = 0. With a single server nothing
                // changes.
                if (activeServer == lastKnown && Config.Servers.Length > 1)
                {
                    activeServer = (activeServer + 1) % Config.Servers.Length;
                    serverChosen = false;  // allow another race later if it keeps failing
                }
            }
        }

        // Race all edges in parallel (GET /ping); the first one that ANSWERS wins
        // and becomes the active server. Skipped once a winner has been chosen.
        static async Task RaceServers(int timeoutMs)
        {
            // The check and the later write sit under separate locks, so two callers may race at
            // the same time; the second check at the write keeps the first winner.
            lock (serverLock) { if (serverChosen) return; }
            var pings = new List<Task<int>>();
            for (int i = 0; i < Config.Servers.Length; i++)
            {
                // A for loop shares one variable across iterations, so each lambda needs its own
                // copy of the index.
                int index = i;
                pings.Add(Task.Run(async () =>
                {
                    var req = new HttpRequestMessage(HttpMethod.Get,
                        Config.Servers[index] + "/api/v1/ping");
                    req.Headers.TryAddWithoutValidation("User-Agent", "GameLoader/1.0.16");
                    // Any status code counts as an answer; a timeout cancels the ping, which then
                    // ends Canceled or Faulted and cannot win.
                    using (var cts = new System.Threading.CancellationTokenSource(timeoutMs))
                    using (var res = await Http.SendAsync(req,
                        HttpCompletionOption.ResponseHeadersRead, cts.Token))
                        return index;  // responded at all = reachable
                }));
            }
            // Failed pings are dropped and the loop waits for the next one. If none completes, no
            // winner is stored and the next Send races again. Losing pings are left running.
            while (pings.Count > 0)
            {
                Task<int> fin = await Task.WhenAny(pings);
                pings.Remove(fin);
                if (fin.Status == TaskStatus.RanToCompletion)  // first answer wins
                {
                    lock (serverLock)
                    {
                        if (!serverChosen) { activeServer = fin.Result; serverChosen = true; }
                    }
                    break;
                }
            }
        }

        async Task<HttpResponseMessage> Send(string method, string path, object body, bool auth,
                                             int timeoutMs, bool headersOnly, int attempts)
        {
            // Race until a winner has been chosen.
            try { await RaceServers(4000); } catch { }

            Exception error = null;
            // One pass per configured server; each failed pass advances the index, so a request
            // visits every server once unless other callers move the index as well.
            int passes = Config.Servers.Length;
            for (int pass = 0; pass < passes; pass++)
            {
                int lastKnown;
                lock (serverLock) { lastKnown = activeServer; }
                string server = Config.Servers[lastKnown % Config.Servers.Length];

                for (int attempt = 0; attempt < attempts; attempt++)
                {
                    // No-proxy fallback only on the last attempt against each server.
                    HttpClient client = (attempts > 1 && attempt == attempts - 1)
                                        ? HttpDirect : Http;
                    // Only thrown exceptions are retried; a response with an error status is
                    // returned at once.
                    try
                    {
                        // Later attempts are capped at 12000 ms: a 15000 ms call gets 15000, then
                        // 12000 and 12000, while 8000 stays 8000.
                        return await SendOnce(client, server, method, path, body, auth,
                                              attempt == 0 ? timeoutMs : Math.Min(timeoutMs, 12000),
                                              headersOnly);
                    }
                    catch (Exception e)
                    {
                        error = e;
                        // Waits 600 ms after the first failure and 1500 ms after the second, with
                        // no wait after the last attempt.
                        if (attempt < attempts - 1)
                            await Task.Delay(attempt == 0 ? 600 : 1500);
                    }
                }
                AdvanceServer(lastKnown);  // this server's whole route failed — try the next
            }

            // Reached only when every attempt on every server threw; status 0 marks that no
            // response arrived, and the message comes from the last exception.
            throw new ApiException(Net.Describe(error), 0);
        }

        async Task<HttpResponseMessage> SendOnce(HttpClient client, string server, string method,
                                                 string path, object body, bool auth,
                                                 int timeoutMs, bool headersOnly)
        {
            // The path is joined to the server as is, so it must begin with a slash.
            var req = new HttpRequestMessage(new HttpMethod(method), server + path);
            req.Headers.TryAddWithoutValidation("User-Agent", "GameLoader/1.0.16");
            if (body != null)
                req.Content = new StringContent(Json.Stringify(body), Encoding.UTF8, "application/json");
            if (auth && token != null)
                req.Headers.Authorization =
                    new System.Net.Http.Headers.AuthenticationHeaderValue("Bearer", token);

            // With headersOnly the timeout covers only the wait for headers; the caller reads the
            // body afterwards with no limit from here.
            using (var cts = new System.Threading.CancellationTokenSource(timeoutMs))
            try
            {
                return await client.SendAsync(req, headersOnly
                    ? HttpCompletionOption.ResponseHeadersRead
                    : HttpCompletionOption.ResponseContentRead, cts.Token);
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Uses a string "error" field from a JSON body when there is one. If the body is not such
        /// JSON, for example a 503 HTML page, parsing fails quietly and the message is a generic
        /// one that includes 503.
        /// </summary>
        static async Task<ApiException> ErrorOf(HttpResponseMessage res)
        {
            string msg = null;
            try
            {
                string t = await res.Content.ReadAsStringAsync();
                Dictionary<string, object> j = Json.Obj(Json.Parse(t));
                if (j != null && j.ContainsKey("error") && j["error"] is string)
                    msg = (string)j["error"];
            }
            catch { }
            return new ApiException(msg ?? ("Ошибка сервера (" + (int)res.StatusCode + ")"),
                                    (int)res.StatusCode);
        }

        public async Task<Dictionary<string, object>> Authenticate(string k)
        {
            // Sent without a bearer header; the machine ID ties the key to this computer.
            var body = new Dictionary<string, object> { { "key", k }, { "hwid", Sys.Hwid() } };
            using (HttpResponseMessage res = await Send("POST", "/api/v1/auth", body, false, 15000, false))
            {
                if (!res.IsSuccessStatusCode) throw await ErrorOf(res);
                string t = await res.Content.ReadAsStringAsync();
                Dictionary<string, object> j = Json.Obj(Json.Parse(t));
                token = Json.Str(j, "token");
                key = k;
                // The token is stored privately and removed, so callers get only the remaining
                // account fields.
                j.Remove("token");
                return j;
            }
        }

        // headersOnly: return on response headers so the caller can read the body itself.
        public Task<HttpResponseMessage> Authed(string path, int timeoutMs, bool headersOnly)
        { return AuthedRequest("GET", path, null, timeoutMs, headersOnly); }

        // Authenticated POST — same 401 re-auth handling as Authed().
        public Task<HttpResponseMessage> AuthedPost(string path, object body, int timeoutMs)
        { return AuthedRequest("POST", path, body, timeoutMs, false); }

        async Task<HttpResponseMessage> AuthedRequest(string method, string path, object body,
                                                      int timeoutMs, bool headersOnly)
        {
            if (token == null) throw new ApiException("Требуется авторизация", 401);
            HttpResponseMessage res = await Send(method, path, body, true, timeoutMs, headersOnly);
            // Only one new sign-in is tried. If Authenticate throws, its error is passed on; a
            // second 401 falls through to ErrorOf.
            if (res.StatusCode == System.Net.HttpStatusCode.Unauthorized && key != null)
            {
                // The first response is disposed before the retry replaces it.
                res.Dispose();
                await Authenticate(key);
                res = await Send(method, path, body, true, timeoutMs, headersOnly);
            }
            // On success the caller owns the response and must dispose it.
            if (!res.IsSuccessStatusCode) { var err = await ErrorOf(res); res.Dispose(); throw err; }
            return res;
        }

        public async Task<Dictionary<string, object>> Me()
        {
            using (HttpResponseMessage res = await Authed("/api/v1/me", 15000, false))
                return Json.Obj(Json.Parse(await res.Content.ReadAsStringAsync()));
        }

        public async Task<bool> Ping()
        {
            try
            {
                // Two attempts per server instead of three, so the second attempt already uses the
                // proxy-free client; a response with an error status or any exception gives false.
                using (HttpResponseMessage res = await Send("GET", "/api/v1/ping", null, false, 8000, false, 2))
                    return res.IsSuccessStatusCode;
            }
            catch { return false; }
        }
    }
}
