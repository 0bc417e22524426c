/*
 * Checks the release servers for the newest published loader and, when its verified metadata names
 * a version other than 1.0.16, replaces the running build. RunSyncCore queries the servers,
 * verifies the manifest envelope, then blocks the calling thread in a modal ProgressWindow while
 * RunUpdate runs on a separate STA thread. That worker downloads the build into a fresh temp
 * directory, verifies it, copies this executable there as updater.exe and starts it. It reports
 * progress and the outcome only by posting to the window's synchronization context. When the
 * window closes after a successful hand-off, the process exits so the updater can take over.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Net.Http;
using System.Threading;
using System.Threading.Tasks;
using System.Windows.Forms;

namespace GameLoader {
    internal static class MandatoryUpdate {
        /// <summary>
        /// Swallows every exception from the whole check, including a missing manifest key or a
        /// verification failure, so the caller always continues with the current build when
        /// anything goes wrong.
        /// </summary>
        public static void RunSync() {
            try { RunSyncCore(); } catch {
                // Any failure leaves the current build running.
            }
        }

        private static void RunSyncCore() {
            Dictionary<string, object> latest;
            // A network failure returns without updating; a null result means no server answered
            // successfully or the answer held no latest entry.
            try { latest = QueryLatest().GetAwaiter().GetResult(); } catch { return; }
            if (latest == null) return;
            Dictionary<string, object> envelope = Json.Obj(latest["manifest"]);
            Dictionary<string, object> metadata = ReleaseIntegrity.VerifyLoader(envelope); // security-critical before UI
            // Every field used from here on comes from the dictionary VerifyLoader returns, not
            // from the raw envelope.
            string version = Json.Str(metadata, "version");
            if (string.IsNullOrEmpty(version) || version == "1.0.16") return;
            string sha = Json.Str(metadata, "sha256");
            long expected = Json.Long(metadata, "size");
            // A digest must be 64 characters, the length of a hex SHA-256, and the size must lie
            // between 1 and 67108864 bytes (64 MiB); a null sha throws here and is caught by
            // RunSync.
            if (sha.Length != 64 || expected <= 0 || expected > 67108864) return;

            using (ProgressWindow window = new ProgressWindow(version)) {
                // Installing a Windows Forms context on this thread gives the worker a way to post
                // to the window; the message loop of ShowDialog below runs those posts.
                SynchronizationContext.SetSynchronizationContext(new WindowsFormsSynchronizationContext());
                SynchronizationContext ui = SynchronizationContext.Current;
                Thread worker = new Thread(delegate() { RunUpdate(envelope, metadata, sha, window, ui); }) { IsBackground = true };
                worker.SetApartmentState(ApartmentState.STA);
                worker.Start();
                // Blocks until RunUpdate posts a Close, because the window offers the user no way
                // to close it and refuses the keyboard's close until then.
                window.ShowDialog();
                // Exiting releases the running executable so the started updater, which was given
                // this process id, can work on it; after a failure the method returns and startup
                // continues.
                if (window.HandedOff) Environment.Exit(0);
            }
        }

        private static async Task<Dictionary<string, object>> QueryLatest() {
            using (HttpClientHandler raw = new HttpClientHandler()) {
                raw.UseProxy = true;
                using (HttpClient client = new HttpClient(raw)) {
                    client.Timeout = TimeSpan.FromSeconds(12);
                    // Servers are tried in order; an error status or exception moves to the next
                    // one, but the first successful response decides the result even if it lacks
                    // latest.
                    foreach (string server in Config.Servers) {
                        try {
                            HttpRequestMessage req = new HttpRequestMessage(HttpMethod.Get, server + "/api/v1/public/loader-latest");
                            req.Headers.TryAddWithoutValidation("User-Agent", "GameLoader/1.0.16");
                            req.Headers.TryAddWithoutValidation("X-Loader-Product", "v1");
                            using (HttpResponseMessage response = await client.SendAsync(req)) {
                                if (!response.IsSuccessStatusCode) continue;
                                Dictionary<string, object> top = Json.Obj(Json.Parse(await response.Content.ReadAsStringAsync()));
                                return top != null && top.ContainsKey("latest") ? Json.Obj(top["latest"]) : null;
                            }
                        } catch {
                            // Try the next server.
                        }
                    }
                }
            }
            return null;
        }

        private class ProgressWindow : Form {
            public bool HandedOff, Finished;
            private readonly Label title = new Label();
            private readonly ProgressBar bar = new ProgressBar();
            private readonly Label status = new Label();
            public ProgressWindow(string version) {
                Text = "Loader";
                FormBorderStyle = FormBorderStyle.FixedDialog;
                MaximizeBox = false; MinimizeBox = false;
                StartPosition = FormStartPosition.CenterScreen;
                ClientSize = new System.Drawing.Size(380, 140);
                ControlBox = false;   // mandatory security update cannot be cancelled or closed
                BackColor = System.Drawing.Color.FromArgb(24, 24, 28);
                ForeColor = System.Drawing.Color.FromArgb(230, 232, 240);
                Font = new System.Drawing.Font("Segoe UI", 9f);

                title.Text = "Устанавливаем обновление до " + version;
                title.AutoSize = false; title.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
                title.SetBounds(16, 16, ClientSize.Width - 32, 24);

                status.Text = "Загрузка… 0%"; status.AutoSize = false; status.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
                status.ForeColor = System.Drawing.Color.FromArgb(180, 184, 196);
                status.SetBounds(16, 92, ClientSize.Width - 32, 24);

                bar.Minimum = 0; bar.Maximum = 100; bar.Value = 0;
                bar.Style = ProgressBarStyle.Continuous;
                bar.SetBounds(20, 52, ClientSize.Width - 40, 22);

                Controls.AddRange(new Control[] { title, bar, status });
            }

            protected override void OnFormClosing(FormClosingEventArgs e) {
                if (!Finished && e.CloseReason == CloseReason.UserClosing) e.Cancel = true;
                base.OnFormClosing(e);
            }

            public void UpdateProgress(long received, long total) {
                // Integer percentage clamped to 100; for example 3145728 of 12582912 bytes gives
                // 314572800 / 12582912 = 25, and a zero total shows 0.
                int percent = total > 0 ? (int)Math.Min(100, received * 100 / total) : 0;
                if (bar.Value != percent) bar.Value = percent;
                double mb = received / 1048576.0, totalMb = total / 1048576.0;
                status.Text = string.Format("Загрузка… {0}%  ({1:F1} / {2:F1} МБ)", percent, mb, totalMb);
            }
        }

        private static void RunUpdate(Dictionary<string, object> envelope, Dictionary<string, object> metadata,
                string sha, ProgressWindow window, SynchronizationContext ui) {
            string temporaryDirectory = null;
            bool handedOff = false;
            try {
                // A random suffix keeps concurrent or leftover runs from sharing a directory.
                temporaryDirectory = Path.Combine(Path.GetTempPath(), "GameLoader.MandatoryUpdate." + Sys.Rand(16));
                Directory.CreateDirectory(temporaryDirectory);
                string download = Path.Combine(temporaryDirectory, "Loader.exe");
                long expectedSize = Json.Long(metadata, "size");
                using (HttpClientHandler raw = new HttpClientHandler()) {
                    raw.UseProxy = true;
                    using (HttpClient client = new HttpClient(raw)) {
                        client.Timeout = TimeSpan.FromMinutes(5);
                        Exception lastError = null; bool downloaded = false;
                        foreach (string server in Config.Servers) {
                            // On failure the partial file is deleted, because DownloadTo opens it
                            // with CreateNew and would fail on the next server if it remained.
                            try { DownloadTo(client, server + "/api/v1/public/loader/" + sha, download, expectedSize, window, ui); downloaded = true; break; }
                            catch (Exception ex) { lastError = ex; try { if (File.Exists(download)) File.Delete(download); } catch { } }
                        }
                        // If Config.Servers is empty, lastError is null and the generic message is
                        // thrown instead.
                        if (!downloaded) throw lastError ?? new Exception("Не удалось скачать обновление");
                    }
                }
                // Verify the complete download before any bytes reach the install path.
                SelfUpdate.VerifyFile(download, metadata);
                File.WriteAllText(Path.Combine(temporaryDirectory, "manifest.json"), Json.Stringify(envelope));
                // The updater is a copy of this executable, so it can run from the temp directory
                // while the original file is replaced.
                File.Copy(Application.ExecutablePath, Path.Combine(temporaryDirectory, "updater.exe"));

                string directory = Path.GetDirectoryName(Application.ExecutablePath);
                // Creating and deleting a probe file proves the install directory is writable
                // before the hand-off; if it is not, the exception takes the failure path and
                // nothing is launched.
                string writeProbe = Path.Combine(directory, ".loader-write-" + Sys.Rand(8));
                using (File.Create(writeProbe)) { }
                File.Delete(writeProbe);

                string setId = "mandatory-" + Sys.Rand(12);
                // Arguments are this process id, the executable path in quotes with any quote
                // characters removed so it stays one argument, and a random set id.
                ProcessStartInfo updater = new ProcessStartInfo(Path.Combine(temporaryDirectory, "updater.exe"),
                    "--apply-loader-update " + Process.GetCurrentProcess().Id + " \"" + Application.ExecutablePath.Replace("\"", "") + "\" " + setId);
                updater.UseShellExecute = false; updater.CreateNoWindow = true; updater.WorkingDirectory = temporaryDirectory;
                Process.Start(updater);
                handedOff = true;
                // Only this posted Close sets HandedOff true, which makes RunSyncCore exit the
                // process.
                ui.Post(delegate(object _) { window.HandedOff = true; window.Finished = true; window.Close(); }, null);
            } catch (Exception ex) {
                string message = ex.Message;
                ui.Post(delegate(object _) {
                    MessageBox.Show(window, "Не удалось установить обязательное обновление лоадера.\n\n" + message + "\n\nЗакройте лоадер и попробуйте снова.",
                        "Loader", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    window.HandedOff = false; window.Finished = true; window.Close();
                }, null);
            } finally {
                // The temp directory is kept after a hand-off because updater.exe and the verified
                // files run from it; otherwise it is removed, ignoring errors.
                if (!handedOff && temporaryDirectory != null) { try { if (Directory.Exists(temporaryDirectory)) Directory.Delete(temporaryDirectory, true); } catch { } }
            }
        }

        private static void DownloadTo(HttpClient client, string url, string path, long total, ProgressWindow window, SynchronizationContext ui) {
            using (HttpRequestMessage request = new HttpRequestMessage(HttpMethod.Get, url)) {
                request.Headers.TryAddWithoutValidation("User-Agent", "GameLoader/1.0.16");
                // ResponseHeadersRead lets the body stream in chunks instead of being buffered
                // whole, so progress can be reported while it arrives.
                using (HttpResponseMessage response = client.SendAsync(request, HttpCompletionOption.ResponseHeadersRead).GetAwaiter().GetResult()) {
                    if (!response.IsSuccessStatusCode) throw new Exception("Сервер отклонил запрос файла (" + (int)response.StatusCode + ")");
                    using (Stream incoming = response.Content.ReadAsStreamAsync().GetAwaiter().GetResult())
                    using (FileStream output = new FileStream(path, FileMode.CreateNew, FileAccess.Write)) {
                        byte[] buffer = new byte[65536]; Stopwatch throttle = Stopwatch.StartNew(); long received = 0; int count;
                        while ((count = incoming.Read(buffer, 0, buffer.Length)) != 0) {
                            // Exceeding the signed size aborts at once, bounding the file to the
                            // size checked in RunSyncCore; a shorter body ends the loop without an
                            // error here.
                            received += count; if (received > total) throw new Exception("Размер превышает подписанную сборку");
                            output.Write(buffer, 0, count);
                            // Progress is posted at most about every 100 ms, plus once when the
                            // final expected byte arrives.
                            if (throttle.ElapsedMilliseconds >= 100 || received == total) {
                                // Copies are taken because the posted delegate runs later on the
                                // UI thread, when received may already have grown.
                                long snapshotReceived = received, snapshotTotal = total;
                                ui.Post(delegate(object _) { window.UpdateProgress(snapshotReceived, snapshotTotal); }, null);
                                throttle.Restart();
                            }
                        }
                    }
                }
            }
        }
    }
}
