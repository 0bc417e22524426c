/*
 * Sets up process-wide TLS and connection settings once, installs a certificate check that can
 * accept a server chain only for hosts listed in Config.Servers and only when the rebuilt chain
 * contains one of the built-in certificates, creates HttpClient instances with an optional system
 * proxy, and maps connection exceptions to user messages. Create calls Init, so building a client
 * is enough to install the settings and the callback. Validate rebuilds the chain with the
 * built-in certificates added. Describe walks the exception chain and stores the raw details in
 * LastDetail.
 */
using System;
using System.Collections.Generic;
using System.Net;
using System.Net.Http;
using System.Net.Sockets;
using System.Net.Security;
using System.Security.Authentication;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;
using System.Text;
using System.Threading.Tasks;

namespace GameLoader
{
    // Доверие проверяем по прописанным сертификатам: для своих серверов цепочка должна содержать один из них.
    // Проверяется не только корневой сертификат - промежуточный тоже прописан.
    static class Net
    {
        public const bool Ru = true;

        /// <summary>
        /// Base64 DER certificates; static fields initialise in textual order, so this array must
        /// stay above Pinned, and Pinned above PinnedHashes, or LoadPinned and LoadHashes would
        /// read null.
        /// </summary>
        static readonly string[] PinnedBase64 = new string[]
        {
            "MIICizCCAhGgAwIBAgIQXd1w3TH4AchcGGp6BLgK/jAKBggqhkjOPQQDAzAuMQswCQYDVQQGEwJVUzENMAsGA1UEChMESVNSRzEQMA4GA1UEAxMHUm9vdCBZRTAeFw0yNTA5MDMwMDAwMDBaFw0yODA5MDIyMzU5NTlaMDMxCzAJBgNVBAYTAlVTMRYwFAYDVQQKEw1MZXQncyBFbmNyeXB0MQwwCgYDVQQDEwNZRTEwdjAQBgcqhkjOPQIBBgUrgQQAIgNiAAQHZVB1/mimla2hfSurylScjPMZaOJXLz/NnAc2sylm8WDyhU9Ccp+zASQi5vSwGGJjSGklkD9fdPR8GpyDIOIjCEfrnbt/v+ZSEPLLEGbaM6EccDbN7p9xteIm2Avf+ryjge4wgeswDgYDVR0PAQH/BAQDAgGGMBMGA1UdJQQMMAoGCCsGAQUFBwMBMBIGA1UdEwEB/wQIMAYBAf8CAQAwHQYDVR0OBBYEFLsgykcL/tflnPmPCSqjjDdFsbzYMB8GA1UdIwQYMBaAFKPIJlqOoUzQNWP8myPIOq5W809WMDIGCCsGAQUFBwEBBCYwJDAiBggrBgEFBQcwAoYWaHR0cDovL3llLmkubGVuY3Iub3JnLzATBgNVHSAEDDAKMAgGBmeBDAECATAnBgNVHR8EIDAeMBygGqAYhhZodHRwOi8veWUuYy5sZW5jci5vcmcvMAoGCCqGSM49BAMDA2gAMGUCMQDgjUEahFT/h3DRakqiPZpLvPgfZwkt6K2EOMmh1nvEzl83eMLYcod4GCl3b0J1Nn0CMBNYmEQJb4CEG5WoOe7aRn/LVKu6saHmHEynI7ysIPd8zQsK1HdmhlHKlw9Z5GpGvA==",
            "MIICpjCCAiugAwIBAgIRAIchZfw0tuX7qK3Vs3BftTowCgYIKoZIzj0EAwMwTzELMAkGA1UEBhMCVVMxKTAnBgNVBAoTIEludGVybmV0IFNlY3VyaXR5IFJlc2VhcmNoIEdyb3VwMRUwEwYDVQQDEwxJU1JHIFJvb3QgWDIwHhcNMjYwNTEzMDAwMDAwWhcNMzIwOTAyMjM1OTU5WjAuMQswCQYDVQQGEwJVUzENMAsGA1UEChMESVNSRzEQMA4GA1UEAxMHUm9vdCBZRTB2MBAGByqGSM49AgEGBSuBBAAiA2IABDwS/6vhrcVqcbBo+wgdI3fwn9x7DNJJOY/lTOti0vkwuRN87RhEhTH17E7XyFjWsPYhIPt/wzOqxTd2b+4ZJNy9ID04YywF9U5zasDVyGSNErVNtz8uSGh5izW87j77GaOB6zCB6DAOBgNVHQ8BAf8EBAMCAQYwEwYDVR0lBAwwCgYIKwYBBQUHAwEwDwYDVR0TAQH/BAUwAwEB/zAdBgNVHQ4EFgQUo8gmWo6hTNA1Y/ybI8g6rlbzT1YwHwYDVR0jBBgwFoAUfEKWrt5LSDv6kviejM9ti6lyN5UwMgYIKwYBBQUHAQEEJjAkMCIGCCsGAQUFBzAChhZodHRwOi8veDIuaS5sZW5jci5vcmcvMBMGA1UdIAQMMAowCAYGZ4EMAQIBMCcGA1UdHwQgMB4wHKAaoBiGFmh0dHA6Ly94Mi5jLmxlbmNyLm9yZy8wCgYIKoZIzj0EAwMDaQAwZgIxAMU19WCtmxVND8UHBZRoma49Z7jPs64Dma0eTu1OChVbB/2J7GV3nvYKAx54uk1G9QIxAO0miLVJu8PLNiXXXkiE/gsK3CTRTF/aeo4bMX42Zw40csRU6AC26hSW1/IWaas6dg==",
            "MIIEcDCCAligAwIBAgIQbI8dxyfHEX97r4U6yYD5zTANBgkqhkiG9w0BAQsFADBPMQswCQYDVQQGEwJVUzEpMCcGA1UEChMgSW50ZXJuZXQgU2VjdXJpdHkgUmVzZWFyY2ggR3JvdXAxFTATBgNVBAMTDElTUkcgUm9vdCBYMTAeFw0yNjA1MTMwMDAwMDBaFw0zMjA5MDIyMzU5NTlaME8xCzAJBgNVBAYTAlVTMSkwJwYDVQQKEyBJbnRlcm5ldCBTZWN1cml0eSBSZXNlYXJjaCBHcm91cDEVMBMGA1UEAxMMSVNSRyBSb290IFgyMHYwEAYHKoZIzj0CAQYFK4EEACIDYgAEzZvVn4CDCuwJSvMWSj5cz3es3mcFDR0HttwW+1qLFNvicWDEukWVEYmO6gbf9yoWHKS5xcUy4APgHoIYOIvXRdgKam7mAHf7AlF9ItgKbppbd9/w+kHsOdx1ymgHDB/qo4H1MIHyMA4GA1UdDwEB/wQEAwIBBjAdBgNVHSUEFjAUBggrBgEFBQcDAQYIKwYBBQUHAwIwDwYDVR0TAQH/BAUwAwEB/zAdBgNVHQ4EFgQUfEKWrt5LSDv6kviejM9ti6lyN5UwHwYDVR0jBBgwFoAUebRZ5nu25eQBc4AIiMgaWPbpm24wMgYIKwYBBQUHAQEEJjAkMCIGCCsGAQUFBzAChhZodHRwOi8veDEuaS5sZW5jci5vcmcvMBMGA1UdIAQMMAowCAYGZ4EMAQIBMCcGA1UdHwQgMB4wHKAaoBiGFmh0dHA6Ly94MS5jLmxlbmNyLm9yZy8wDQYJKoZIhvcNAQELBQADggIBAD2/e9frmMxNpCV03qUHegg+MV2wz9644YoXdqtH8RyWYcBO7xfjjGEXdU1e/o0OkEFiynUCOSIk/vLLo7ttz6CPAeNlWfC0XNkoGeWgK6jjXvozBaGuGH5n0UfoshMeWTuURqNN5G00sSXDTBrpp2+mgvdZQjb8K11TYMA25QA+YHNfbIEL0BniAhKS2gsnJjSzrdZLI+EZ7SEyqdR2rkjd1KutLDU+n3TFyxjniZVGur4YlhMP3mY/dV95IruAkkjOZier6hGBdEgZXXvaCz9u9iVEadsIE75pAGL8oHV5vxdARDiotRpul1IN/UZwzAbrfUFcw1HkAcYD/mlZfnQ2ieCF2MS7j3Vhv7JPDKp45fmykmzYNSrumRW0upFFKDBOoF7hsOb7oLyHS+Uft6jOUfOrogj8YUx38hKb2K20r42OgsSdDdxdeYWcMS3Sb6mwJeSZEYxJ2gaXnDSPaKhhrNkYwljyVQyr4Nq+MEJytXNTnHqaAcrNwZlVpcJL1KBnMrMjP7eanvUwL3FYj3cF17jtboLt7gLoi4+2rWZFvn+w54jmd/FIuhhZcEaU/wvU6BUNMtcVquVGHp7itQeDth5j+XL3j4WJ2SABwzUl6OeYdgpIt/ITZa+pTT0mQ/r5XyA4MEAiabn7XJjvCERlF2dcn2wqJw+CreTkkQ2R"
        };

        /// <summary>
        /// Only entries that decoded become certificates here, so this array can be shorter than
        /// PinnedBase64.
        /// </summary>
        static readonly X509Certificate2[] Pinned = LoadPinned();
        /// <summary>
        /// SHA-256 of each certificate's DER bytes; Validate matches chain elements by these
        /// hashes, not by subject or issuer.
        /// </summary>
        static readonly HashSet<string> PinnedHashes = LoadHashes();
        /// <summary>
        /// Guards Init so the settings and the callback are applied once per process; it is a plain
        /// flag with no locking.
        /// </summary>
        static bool initialized;
        /// <summary>
        /// Overwritten on every Describe call; it holds only the last error's text.
        /// </summary>
        public static string LastDetail = "";

        static X509Certificate2[] LoadPinned()
        {
            var list = new List<X509Certificate2>();
            foreach (string b64 in PinnedBase64)
            {
                // An entry that fails to decode is skipped silently, which drops that certificate
                // from both Pinned and PinnedHashes.
                try { list.Add(new X509Certificate2(Convert.FromBase64String(b64))); } catch { }
            }
            return list.ToArray();
        }

        static string Sha256Hex(byte[] data)
        {
            using (var sha = SHA256.Create())
            {
                // BitConverter gives "AB-01-..."; removing the dashes leaves 64 uppercase hex
                // characters for a 32-byte hash.
                return BitConverter.ToString(sha.ComputeHash(data)).Replace("-", "");
            }
        }

        static HashSet<string> LoadHashes()
        {
            // Case-insensitive comparison lets a lowercase hex hash still match the uppercase
            // output of Sha256Hex.
            var set = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
            foreach (X509Certificate2 cert in Pinned)
            {
                set.Add(Sha256Hex(cert.RawData));
            }
            return set;
        }

        public static void Init()
        {
            // Later calls return at once, so changes to ServicePointManager made elsewhere after
            // the first call are not reset.
            if (initialized) return;
            initialized = true;

            try
            {
                // Включаем TLS 1.2 и TLS 1.3; если система не принимает TLS 1.3 - только TLS 1.2.
                ServicePointManager.SecurityProtocol |= SecurityProtocolType.Tls12 | SecurityProtocolType.Tls13;
            }
            catch
            {
                // Runs only when the combined value is rejected, so TLS 1.2 is still added; the |=
                // keeps any protocols already enabled.
                try { ServicePointManager.SecurityProtocol |= SecurityProtocolType.Tls12; } catch { }
            }

            try
            {
                // These settings apply to ServicePointManager defaults; one that throws skips the
                // ones after it in this block, and the callback below is still installed.
                ServicePointManager.Expect100Continue = false;
                ServicePointManager.UseNagleAlgorithm = false;
                ServicePointManager.DefaultConnectionLimit = 16;
                ServicePointManager.CheckCertificateRevocationList = false;
            }
            catch { }

            // Replaces any callback set earlier, and it applies to every HttpWebRequest-based
            // connection in the process, not only to the launcher's servers.
            ServicePointManager.ServerCertificateValidationCallback = new RemoteCertificateValidationCallback(Validate);
        }

        static bool Validate(object sender, X509Certificate certificate, X509Chain chain, SslPolicyErrors errors)
        {
            // A chain the system already accepts passes for any host; the checks below run only
            // when the system check failed.
            if (errors == SslPolicyErrors.None) return true;

            try
            {
                var req = sender as HttpWebRequest;
                // Without a request the host cannot be compared with the server list, so the call
                // is rejected.
                if (req == null || certificate == null) return false;

                // Name mismatch and a missing certificate are never forgiven; only chain errors
                // can still pass below.
                if ((errors & (SslPolicyErrors.RemoteCertificateNotAvailable | SslPolicyErrors.RemoteCertificateNameMismatch)) != 0) return false;

                bool ours = false;
                foreach (string server in Config.Servers)
                {
                    // Each entry is parsed as a URI; one that cannot be parsed throws, and the
                    // catch at the end then rejects the connection.
                    if (string.Equals(req.RequestUri.Host, new Uri(server).Host, StringComparison.OrdinalIgnoreCase)) { ours = true; break; }
                }
                if (!ours) return false;

                var cert = new X509Certificate2(certificate);
                var c = new X509Chain();
                c.ChainPolicy.RevocationMode = X509RevocationMode.NoCheck;
                // Lets the chain end at a root that is not in the Windows store, so a chain built
                // from the built-in certificates can complete.
                c.ChainPolicy.VerificationFlags = X509VerificationFlags.AllowUnknownCertificateAuthority;
                foreach (X509Certificate2 p in Pinned)
                {
                    c.ChainPolicy.ExtraStore.Add(p);
                }
                // Adding the certificates the server sent supplies intermediates that would
                // otherwise be missing.
                if (chain != null)
                {
                    foreach (X509ChainElement el in chain.ChainElements)
                    {
                        c.ChainPolicy.ExtraStore.Add(el.Certificate);
                    }
                }

                // The bool result of Build is ignored; the decision rests on the hash match and on
                // ChainStatus below.
                c.Build(cert);

                bool matched = false;
                foreach (X509ChainElement el in c.ChainElements)
                {
                    // Any element, leaf, intermediate or root, may match; if none of its hashes is
                    // in PinnedHashes, the chain is rejected.
                    if (PinnedHashes.Contains(Sha256Hex(el.Certificate.RawData))) matched = true;
                }
                if (!matched) return false;

                // Example: a status of UntrustedRoot alone passes, while UntrustedRoot together
                // with NotTimeValid fails, because NotTimeValid stays set after the mask is
                // removed.
                var acceptable = X509ChainStatusFlags.UntrustedRoot
                               | X509ChainStatusFlags.RevocationStatusUnknown
                               | X509ChainStatusFlags.PartialChain
                               | X509ChainStatusFlags.OfflineRevocation;
                foreach (X509ChainStatus status in c.ChainStatus)
                {
                    // Each status entry is checked on its own; one entry with any flag outside the
                    // mask rejects the whole chain.
                    if ((status.Status & ~acceptable) != 0) return false;
                }

                return true;
            }
            catch { return false; }
        }

        // Таймаут выключен.
        public static HttpClient Create(bool useProxy)
        {
            // Makes sure the protocol settings and the validation callback are set before the
            // first request goes out.
            Init();
            // With useProxy false the handler makes direct connections even if Windows has a proxy
            // configured.
            var handler = new HttpClientHandler { UseProxy = useProxy };
            if (useProxy)
            {
                // Системный прокси Windows с учетными данными текущего пользователя.
                try
                {
                    IWebProxy sys = WebRequest.GetSystemWebProxy();
                    sys.Credentials = CredentialCache.DefaultCredentials;
                    // If getting the system proxy fails, the handler keeps UseProxy true with its
                    // default proxy.
                    handler.Proxy = sys;
                }
                catch { }
            }
            // Callers must use their own cancellation tokens, since the client never times out a
            // request.
            return new HttpClient(handler) { Timeout = System.Threading.Timeout.InfiniteTimeSpan };
        }

        // Понятная причина для пользователя, подробности - в LastDetail
        public static string Describe(Exception error)
        {
            // A trust flag takes priority over a down flag, so a chain holding both a socket reset
            // and an authentication error still yields the certificate message.
            bool trust = false;
            bool down = false;
            var sb = new StringBuilder();

            // Walks from the outer exception to the innermost one, because HttpClient usually
            // wraps the WebException or SocketException that holds the cause.
            for (Exception e = error; e != null; e = e.InnerException)
            {
                // Example: an HttpRequestException wrapping a WebException gives
                // "HttpRequestException: msg | WebException: msg | ".
                sb.Append(e.GetType().Name).Append(": ").Append(e.Message).Append(" | ");

                var web = e as WebException;
                if (web != null)
                {
                    if (web.Status == WebExceptionStatus.TrustFailure || web.Status == WebExceptionStatus.SecureChannelFailure) trust = true;
                    if (web.Status == WebExceptionStatus.Timeout) down = true;
                }
                if (e is System.Security.Authentication.AuthenticationException) trust = true;
                // TaskCanceledException derives from OperationCanceledException; a cancelled
                // request is reported as an unresponsive server.
                if (e is TaskCanceledException || e is OperationCanceledException) down = true;

                var sock = e as System.Net.Sockets.SocketException;
                if (sock != null)
                {
                    if (sock.SocketErrorCode == SocketError.ConnectionReset || sock.SocketErrorCode == SocketError.TimedOut || sock.SocketErrorCode == SocketError.ConnectionRefused) down = true;
                }
            }
            // When error is null the loop does not run, so LastDetail becomes empty and the
            // generic message is returned.
            LastDetail = sb.ToString();

            if (trust) return "Не удалось установить защищённое соединение. Проверьте дату и время на компьютере и обновите Windows";
            if (down) return "Сервер не отвечает. Возможно, соединение блокируется провайдером, VPN или антивирусом";
            // Default when no known cause was found in the exception chain.
            return "Сервер недоступен. Проверьте подключение к интернету";
        }
    }
}
