/*
 * Looks up a licence key on the key servers and turns the answer into a KeyInfo or an exception.
 * Hosts are tried in order through a client from DravonixCdn.CreateClient. Server errors,
 * unreadable bodies and timeouts move on to the next host, while answers that settle the key's
 * fate stop the loop. ApiException carries the messages for a rejected key, a plain exception
 * means the check itself failed, and the caller's token ends the loop at once.
 */
using System;
using System.Collections.Generic;
using System.Net.Http;
using System.Threading;
using System.Threading.Tasks;

namespace GameLoader
{
    /// <summary>
    /// Клиент проверки ключа на сервере.
    /// Возвращает продукт ключа.
    /// </summary>
    internal static class DravonixApi
    {
        /// <summary>
        /// Result of a successful check: Status is trimmed and lower-cased, and Product is trimmed.
        /// Duration and RemainingTime are copied from the reply as numbers, and this code gives
        /// them no unit.
        /// </summary>
        public sealed class KeyInfo
        {
            public string Status;
            public string Product;
            public long Duration;
            public long RemainingTime;
        }

        private const string KeyCheckToken = "YOUR_KEY_CHECK_TOKEN";

        private static readonly string[] Hosts = new string[]
        {
            "https://api-a.example",
            "https://api-b.example"
        };

        /// <summary>
        /// Built once and shared by all lookups. Each request is also capped at eight seconds
        /// further down.
        /// </summary>
        private static readonly HttpClient Http = DravonixCdn.CreateClient(TimeSpan.FromSeconds(10));

        public static async Task<KeyInfo> GetKeyInfo(string key, CancellationToken cancel)
        {
            // Escaped so that characters such as '/' or '?' in the key cannot change the request
            // path; a null key throws here, before any host is tried.
            string enc = Uri.EscapeDataString(key);
            foreach (string host in Hosts)
            {
                // Checked before each host, so a caller that has cancelled does not start another
                // request.
                cancel.ThrowIfCancellationRequested();
                try
                {
                    using (HttpRequestMessage req = new HttpRequestMessage(
                        HttpMethod.Get, host + "/v1/keys/" + enc))
                    {
                        req.Headers.TryAddWithoutValidation("Authorization", "Bearer " + KeyCheckToken);
                        req.Headers.TryAddWithoutValidation("User-Agent", "HiddenLoader/1.0");
                        req.Headers.TryAddWithoutValidation("Accept", "application/json");
                        using (CancellationTokenSource link =
                            CancellationTokenSource.CreateLinkedTokenSource(cancel))
                        {
                            // Each host gets at most eight seconds, which is less than the
                            // client's ten; the linked source also cancels when the caller's token
                            // does.
                            link.CancelAfter(8000);
                            using (HttpResponseMessage resp =
                                await Http.SendAsync(req, link.Token))
                            {
                                int status = (int)resp.StatusCode;
                                // A 400 or 404 rejects the key itself, so it is reported as an
                                // invalid key with code 401 and is not retried on other hosts.
                                if (status == 400 || status == 404)
                                {
                                    throw new ApiException("Недействительный ключ", 401);
                                }
                                // A 401 or 403 means the launcher's own check token was refused;
                                // the catch below matches this exception by its message so that it
                                // also stops the loop.
                                if (status == 401 || status == 403)
                                {
                                    throw new Exception("Ошибка проверки ключа на сервере Dravonix");
                                }
                                // Any other failure status, such as a 5xx, moves on to the next
                                // host.
                                if (!resp.IsSuccessStatusCode)
                                {
                                    continue;
                                }
                                string body = await resp.Content.ReadAsStringAsync();
                                Dictionary<string, object> d = null;
                                // A body that fails to parse, or that is not a JSON object, is
                                // treated like a failing host.
                                try { d = Json.Obj(Json.Parse(body)); } catch { }
                                if (d == null) continue;
                                string st = Json.Str(d, "status").Trim().ToLowerInvariant();
                                string product = Json.Str(d, "product").Trim();
                                long duration = Json.Long(d, "duration");
                                long remaining = Json.Long(d, "remaining_time");
                                // Tells an absent or null remaining_time apart from a zero one, so
                                // an active key without that field is not taken as expired.
                                bool hasRemaining = d.ContainsKey("remaining_time")
                                    && d["remaining_time"] != null;
                                if (st == "expired")
                                    throw new ApiException("Срок действия ключа истёк", 401);
                                if (st == "banned")
                                    throw new ApiException("Ключ заблокирован", 401);
                                if (st == "frozen")
                                    throw new ApiException("Ключ заморожен", 401);
                                if (st == "deleted" || st == "revoked" || st == "disabled")
                                    throw new ApiException("Недействительный ключ", 401);
                                // For example, status active with duration 30 and remaining_time 0
                                // raises the expiry error, while duration 0 with remaining_time 0
                                // passes, because a key without a duration is not checked for
                                // expiry.
                                if (st == "active" && duration > 0 && hasRemaining && remaining <= 0)
                                    throw new ApiException("Срок действия ключа истёк", 401);
                                // Any other status, unknown ones included, is accepted as long as
                                // a product name is present.
                                if (string.IsNullOrEmpty(product))
                                    throw new ApiException("Недействительный ключ", 401);
                                return new KeyInfo
                                {
                                    Status = st,
                                    Product = product,
                                    Duration = duration,
                                    RemainingTime = remaining
                                };
                            }
                        }
                    }
                }
                catch (ApiException) { throw; }
                catch (OperationCanceledException)
                {
                    // A timeout from the eight-second cap or from the client falls through to the
                    // next host; only the caller's own cancellation is rethrown.
                    if (cancel.IsCancellationRequested) throw;
                }
                catch (Exception ex)
                {
                    // Rethrows the refused-token error raised above; network errors and every
                    // other exception move on to the next host.
                    if (ex.Message == "Ошибка проверки ключа на сервере Dravonix") throw;
                }
            }
            // Reached only when no host gave a decisive answer.
            throw new Exception("Сервер недоступен. Проверьте подключение к интернету");
        }
    }
}
