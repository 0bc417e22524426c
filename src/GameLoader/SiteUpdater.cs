/*
 * Updates the running program in three process stages. RunMandatorySync reads the release manifest
 * with FetchLatest, then shows a progress window while DownloadAndHandoff fetches and verifies the
 * new executable. DownloadAndHandoff fills a temporary folder with the new executable, a metadata
 * file and a copy of the current executable, then starts that copy with the apply argument and the
 * current process id. The copy runs HandleArguments, which waits for the original process to exit
 * and swaps the executable in, keeping a backup. It then starts the new executable with the
 * cleanup argument so that it deletes the temporary folder once the copy has exited.
 */
using System;
using System.Security.Cryptography;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Management;
using System.Runtime.InteropServices;
using System.Security.Principal;
using System.ServiceProcess;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using System.Web.Script.Serialization;
using System.Windows.Forms;
using System.Drawing;
using System.Net.Http;

namespace GameLoader
{
    static class SiteUpdater
    {
        public static bool Busy = false;

        /// <summary>
        /// Splits on dots into integers, so "1.2.10" gives [1,2,10]. Any part that is not an
        /// integer, such as in "1.2.x", gives an empty array, which callers treat as unparsable.
        /// </summary>
        static int[] ParseVersion(string v)
        {
            if (string.IsNullOrEmpty(v)) return new int[0];
            string[] p = v.Trim().Split('.'); int[] r=new int[p.Length];
            for (int i=0;i<p.Length;i++){ int n; if(!int.TryParse(p[i],NumberStyles.Integer,CultureInfo.InvariantCulture,out n)) return new int[0]; r[i]=n; }
            return r;
        }
        static bool IsNewer(string remote,string local)
        {
            int[] a=ParseVersion(remote), b=ParseVersion(local); if(a.Length==0||b.Length==0) return false;
            int n=Math.Max(a.Length,b.Length);
            for(int i=0;i<n;i++){ int x=i<a.Length?a[i]:0, y=i<b.Length?b[i]:0; if(x!=y) return x>y; }
            return false;
        }

        /// <summary>
        /// Returns the SHA-256 of the file's contents as 64 lowercase hex characters, streamed from
        /// disk rather than loaded whole.
        /// </summary>
        static string Digest(string path) {
            using (FileStream fs=File.OpenRead(path)) using (SHA256 sha=SHA256.Create()) {
                byte[] h=sha.ComputeHash(fs); var sb=new StringBuilder(h.Length*2);
                foreach(byte b in h) sb.Append(b.ToString("x2")); return sb.ToString();
            }
        }
        /// <summary>
        /// Checks the size first, so a file of the wrong length is rejected without hashing. The
        /// hash comparison ignores case, so an uppercase expected hash still matches.
        /// </summary>
        static void VerifyFile(string path,long expectedSize,string expectedSha){
            if(new FileInfo(path).Length!=expectedSize || !string.Equals(Digest(path),expectedSha,StringComparison.OrdinalIgnoreCase))
                throw new Exception("Скачанный лоадер не прошёл проверку целостности");
        }
        /// <summary>
        /// Requires exactly 64 hex digits in either case, which is the length of a SHA-256 hex
        /// digest.
        /// </summary>
        static bool IsValidSha256(string s){
            if(string.IsNullOrEmpty(s) || s.Length!=64) return false;
            foreach(char c in s) if(!(Uri.IsHexDigit(c))) return false;
            return true;
        }

        public sealed class ReleaseInfo{ public string Version, Url; public long Size; public string Sha256; }

        /// <summary>
        /// Returns null instead of throwing for every rejection: a failed status, a body that is
        /// not a JSON object, a bad URL, a version that is not newer, an out-of-range size or a
        /// malformed hash. Callers therefore read null as "no update".
        /// </summary>
        public static async Task<ReleaseInfo> FetchLatest(CancellationToken cancel){
            using(var http=DravonixCdn.CreateClient(TimeSpan.FromSeconds(10))){
                using(var rq=new HttpRequestMessage(HttpMethod.Get,"https://updates.example/latest.json")){
                    rq.Headers.TryAddWithoutValidation("User-Agent", "DravoZo/1.0.21");
                    rq.Headers.TryAddWithoutValidation("Cache-Control","no-cache");
                    using(var resp=await http.SendAsync(rq,cancel)){
                        if(!resp.IsSuccessStatusCode) return null;
                        string body=await resp.Content.ReadAsStringAsync(); var d=Json.Obj(Json.Parse(body)); if(d==null) return null;
                        string ver=Json.Str(d,"version").Trim(), sha=Json.Str(d,"sha256").Trim().ToLowerInvariant();
                        long size=Json.Long(d,"size");
                        string file=Json.Str(d,"file").Trim(), url=Json.Str(d,"url").Trim();
                        // Resolves the download URL in order: the explicit url field, then file
                        // joined to the update host, then a default executable path.
                        if(string.IsNullOrEmpty(url) && !string.IsNullOrEmpty(file)) url="https://updates.example/" + file.TrimStart('/');
                        if(string.IsNullOrEmpty(url)) url="https://updates.example/Loader.exe";
                        Uri u;
                        // Allows only absolute HTTPS URLs on the fixed update host, so the
                        // manifest cannot point the download anywhere else.
                        if(!Uri.TryCreate(url,UriKind.Absolute,out u)
                            || u.Scheme!=Uri.UriSchemeHttps
                            || !string.Equals(u.Host,"updates.example",StringComparison.OrdinalIgnoreCase))
                            return null;
                        // The built-in string is the running build's own version. A manifest at or
                        // below it yields null.
                        if(string.IsNullOrEmpty(ver) || !IsNewer(ver, "1.0.21")) return null;
                        // The upper bound is 64 MiB (67108864 bytes). The size must also be
                        // positive, because VerifyFile and the progress percentage both rely on
                        // it.
                        if(size<=0 || size>64*1024*1024 || !IsValidSha256(sha)) return null;
                        return new ReleaseInfo{ Version=ver, Url=url, Size=size, Sha256=sha };
                    }
                }
            }
        }

        // Fetch the manifest and, if newer, answer with the keys the web layer accepts.
        public static async Task<object> CheckForUi(CancellationToken cancel){
            var info=await FetchLatest(cancel);
            if(info==null) return null;
            // sha256 serves as the request id.
            return new Dictionary<string,object>{
                { "request_id", info.Sha256 },
                { "version", info.Version },
                { "size", info.Size }
            };
        }
        public static async Task InstallForUi(string expectedSha,Action<long,long> progress,CancellationToken shutdown){
            // The manifest is re-read here and must still match the expected sha256.
            ReleaseInfo info=await FetchLatest(shutdown);
            // An empty expectedSha skips the match check. Otherwise a manifest that changed since
            // CheckForUi was called aborts the install.
            if(info==null || (!string.IsNullOrEmpty(expectedSha)&&!string.Equals(info.Sha256,expectedSha,StringComparison.OrdinalIgnoreCase)))
                throw new Exception("Обновление больше не актуально");
            await DownloadAndHandoff(info,progress,shutdown);
        }

        /// <summary>
        /// On success the temporary folder is left for the helper process and removed later by the
        /// cleanup mode. On any failure before the helper starts, the finally block deletes it.
        /// </summary>
        static async Task DownloadAndHandoff(ReleaseInfo info,Action<long,long> progress,CancellationToken cancel){
            // The folder name gets 12 hex characters from a new GUID, so concurrent or leftover
            // update folders do not collide.
            string tempRoot=Path.Combine(Path.GetTempPath(),"GameLoader.Update."+Guid.NewGuid().ToString("N").Substring(0,12));
            Directory.CreateDirectory(tempRoot);
            bool handedOff=false;
            try{
                string tempExe=Path.Combine(tempRoot,"Loader.exe");
                using(var http=DravonixCdn.CreateClient(TimeSpan.FromMinutes(5)))
                using(var rq=new HttpRequestMessage(HttpMethod.Get,info.Url)){
                    rq.Headers.TryAddWithoutValidation("User-Agent", "DravoZo/1.0.21");
                    rq.Headers.TryAddWithoutValidation("Cache-Control","no-cache");
                    // ResponseHeadersRead lets the body be streamed in chunks instead of buffered,
                    // which is what makes progress reporting possible.
                    using(var resp=await http.SendAsync(rq,HttpCompletionOption.ResponseHeadersRead,cancel)){
                        if(!resp.IsSuccessStatusCode) throw new Exception("Не удалось скачать обновление (код "+(int)resp.StatusCode+")");
                        using(Stream src=await resp.Content.ReadAsStreamAsync())
                        using(FileStream dst=new FileStream(tempExe,FileMode.CreateNew,FileAccess.Write)){
                            byte[] buf=new byte[65536]; int n; long total=0;
                            var sw=System.Diagnostics.Stopwatch.StartNew();
                            while((n=await src.ReadAsync(buf,0,buf.Length,cancel))>0){
                                total+=n;
                                // Aborts once more bytes arrive than the manifest size, before the
                                // surplus chunk is written.
                                if(total>info.Size) throw new Exception("Размер скачанного файла превышает ожидаемый");
                                await dst.WriteAsync(buf,0,n,cancel);
                                // Progress is reported at most about every 100 ms, and always at
                                // the exact final size. A 20 MiB download therefore ends with a
                                // call of (20971520, 20971520).
                                if(progress!=null && (sw.ElapsedMilliseconds>=100 || total==info.Size)){
                                    progress(total,info.Size);
                                    sw.Restart();
                                }
                            }
                        }
                    }
                }
                // Verification happens after the file stream is closed, so the hash covers the
                // fully flushed file.
                VerifyFile(tempExe,info.Size,info.Sha256);
                // Writes the size and hash as two lines. HandleArguments in the helper process
                // reads them back to verify again before replacing.
                File.WriteAllText(Path.Combine(tempRoot,"meta.txt"),info.Size.ToString(CultureInfo.InvariantCulture)+"\n"+info.Sha256+"\n");
                // The helper is a copy of the current executable, so the original file is not
                // running from that copy and can be overwritten once this process exits.
                File.Copy(Application.ExecutablePath,Path.Combine(tempRoot,"updater.exe"));
                string dir=Path.GetDirectoryName(Application.ExecutablePath);
                // Creates and deletes a throwaway file in the program folder. If write access is
                // missing, this fails here, and the temporary folder is cleaned up before any
                // helper starts.
                string probe=Path.Combine(dir,".loader-write-"+Guid.NewGuid().ToString("N").Substring(0,8));
                using(File.Create(probe)){}File.Delete(probe);
                cancel.ThrowIfCancellationRequested();
                string helper=Path.Combine(tempRoot,"updater.exe");
                var psi=new System.Diagnostics.ProcessStartInfo(helper,"--apply-loader-update "+System.Diagnostics.Process.GetCurrentProcess().Id+" "+Quote(Application.ExecutablePath));
                psi.UseShellExecute=false; psi.CreateNoWindow=true; psi.WorkingDirectory=tempRoot;
                // handedOff is set only after Process.Start returns, so a start failure still
                // triggers cleanup.
                System.Diagnostics.Process.Start(psi);handedOff=true;
            }finally{ if(!handedOff) Cleanup(tempRoot); }
        }

        // Handles the command-line modes used by the update helper copy.
        public static bool HandleArguments(string[] args){
            // Runs in the newly installed executable. A background task waits for the helper
            // process to exit, then deletes its temporary folder. Returning false lets normal
            // startup continue meanwhile.
            if(args.Length==3 && args[0]=="--cleanup-loader-update"){
                string dir=args[2];
                Task.Run(new Action(()=>{ WaitPid(args[1]); Cleanup(dir); }));
                return false;
            }
            // Returns false for any arguments that are not an update mode. In apply mode the
            // method always returns true, even after failure.
            if(args.Length==0 || args[0]!="--apply-loader-update") return false;

            string backup=null, exe=null, newCopy=null;
            bool replaced=false;
            try{
                if(args.Length!=3) throw new Exception("Некорректная команда обновления");
                string currentDir=Path.GetDirectoryName(Application.ExecutablePath);
                string source=Path.Combine(currentDir,"Loader.exe");
                // meta.txt and Loader.exe are read from the helper's own folder, which is the
                // temporary folder DownloadAndHandoff prepared.
                string[] meta=File.ReadAllLines(Path.Combine(currentDir,"meta.txt"));
                long size; string sha;
                if(meta.Length<2 || !long.TryParse(meta[0],NumberStyles.Integer,CultureInfo.InvariantCulture,out size))
                    throw new Exception("Повреждены метаданные обновления");
                sha=meta[1].Trim().ToLowerInvariant(); VerifyFile(source,size,sha);
                exe=Path.GetFullPath(args[2]);
                // The target must be an .exe and must not be the helper itself.
                if(!exe.EndsWith(".exe",StringComparison.OrdinalIgnoreCase) || string.Equals(exe,Application.ExecutablePath,StringComparison.OrdinalIgnoreCase))
                    throw new Exception("Некорректный путь лоадера");
                // Waits up to 30 seconds for the original process to exit before touching its
                // file.
                WaitPid(args[1]);
                string unique=Guid.NewGuid().ToString("N").Substring(0,8);
                // Both names share one random suffix and sit beside the target, so File.Replace
                // works within a single folder.
                newCopy=exe+"."+unique+".new"; backup=exe+"."+unique+".bak";
                // Verifies the copy again to catch a bad copy before it replaces the live file.
                File.Copy(source,newCopy); VerifyFile(newCopy,size,sha);
                // File.Replace moves the new copy over the target and keeps the old executable as
                // the backup. replaced marks when rollback becomes necessary.
                File.Replace(newCopy,exe,backup); replaced=true;
                // Passes this helper's id and the temporary folder, so the new executable's
                // cleanup mode waits for this process and then deletes the folder.
                var psi=new System.Diagnostics.ProcessStartInfo(exe,"--cleanup-loader-update "+System.Diagnostics.Process.GetCurrentProcess().Id+" "+Quote(currentDir));
                psi.UseShellExecute=false; psi.WorkingDirectory=Path.GetDirectoryName(exe);
                System.Diagnostics.Process.Start(psi);
                try { File.Delete(backup); } catch { }
            }catch(Exception ex){
                // Restores the backup only if the swap already happened. Errors during the restore
                // are swallowed so the message box still appears.
                if(replaced && backup!=null && File.Exists(backup)){
                    try { File.Copy(backup,exe,true); File.Delete(backup); } catch { }
                }
                MessageBox.Show("Не удалось обновить лоадер. Запустите его снова.\n\n"+ex.Message,"Loader",MessageBoxButtons.OK,MessageBoxIcon.Error);
            }finally{ if(newCopy!=null) try{File.Delete(newCopy);}catch{} }
            return true;
        }
        /// <summary>
        /// Returns at once for an unparsable id or this process's own id. GetProcessById throws
        /// ArgumentException when the process has already exited, which counts as done.
        /// </summary>
        static void WaitPid(string value){
            int pid;
            if(!int.TryParse(value,out pid) || pid==System.Diagnostics.Process.GetCurrentProcess().Id) return;
            try {
                using(var proc=System.Diagnostics.Process.GetProcessById(pid))
                    proc.WaitForExit(30000);
            } catch(ArgumentException) { }
        }
        /// <summary>
        /// Removes embedded quotes before wrapping, so a path forms exactly one command-line
        /// argument.
        /// </summary>
        static string Quote(string s) { return "\"" + s.Replace("\"", "") + "\""; }
        /// <summary>
        /// Failures are ignored, so cleanup never interrupts startup or an update.
        /// </summary>
        static void Cleanup(string dir){ try{ if(Directory.Exists(dir)) Directory.Delete(dir,true); }catch{} }

        /// <summary>
        /// HandedOff tells RunMandatorySync whether the helper was started and the process should
        /// exit after the dialog closes.
        /// </summary>
        sealed class UpdateProgressWindow : Form
        {
            readonly Label status;
            readonly ProgressBar bar;
            public bool HandedOff;
            public UpdateProgressWindow(string version)
            {
                Text = "Loader";
                FormBorderStyle = FormBorderStyle.FixedDialog;
                // With no control box, the user cannot close the dialog. It closes only through
                // the callbacks posted from the download thread.
                ControlBox = false;
                StartPosition = FormStartPosition.CenterScreen;
                ClientSize = new Size(360, 108);
                BackColor = Color.FromArgb(14, 14, 18);
                ForeColor = Color.FromArgb(240, 240, 245);
                var title = new Label {
                    Text = "Обновление Loader до v" + version + "…",
                    Left = 20, Top = 18, Width = 320, Height = 22,
                    Font = new Font("Segoe UI", 10, FontStyle.Bold),
                    ForeColor = Color.White
                };
                status = new Label {
                    Text = "Загрузка…", Left = 20, Top = 44, Width = 320, Height = 18,
                    Font = new Font("Segoe UI", 9),
                    ForeColor = Color.FromArgb(170, 170, 185)
                };
                bar = new ProgressBar {
                    Left = 20, Top = 70, Width = 320, Height = 16,
                    Minimum = 0, Maximum = 100,
                    Style = ProgressBarStyle.Continuous
                };
                Controls.Add(title); Controls.Add(status); Controls.Add(bar);
            }
            public void UpdateProgress(long received, long total) {
                if(IsDisposed) return;
                // Uses 64-bit arithmetic before narrowing to a percentage. For example,
                // 5242880*100/20971520 gives 25, and a total of 0 or less shows 0.
                int pct = total > 0 ? (int)Math.Min(100, received * 100 / total) : 0;
                bar.Value = pct;
                status.Text = string.Format(CultureInfo.InvariantCulture,
                    "Загрузка… {0}% ({1:0.0} / {2:0.0} МБ)", pct,
                    received / 1048576.0, total / 1048576.0);
            }
        }
        /// <summary>
        /// A failed or empty manifest check returns quietly, and startup continues without showing
        /// a window.
        /// </summary>
        public static void RunMandatorySync() {
            // Shows a progress window while the download runs on a background thread.
            try {
                ReleaseInfo info = null;
                try { info = FetchLatest(CancellationToken.None).GetAwaiter().GetResult(); }
                catch { info = null; }
                if(info==null) return;

                using(var window = new UpdateProgressWindow(info.Version)){
                    // Installs a Windows Forms context on this thread so that Post from the
                    // download thread runs its callbacks on the dialog's message loop.
                    SynchronizationContext.SetSynchronizationContext(new WindowsFormsSynchronizationContext());
                    var ui = SynchronizationContext.Current;
                    var job = new Thread(()=>{
                        try{
                            // Progress values are posted rather than applied directly, because
                            // Windows Forms controls must be changed on the thread that created
                            // them.
                            DownloadAndHandoff(info, (r,t) => ui.Post(_ => {
                                window.UpdateProgress(r,t);
                            },null), CancellationToken.None)
                                .GetAwaiter().GetResult();
                            // Closing the window ends ShowDialog, which lets this thread decide
                            // whether to exit.
                            ui.Post(_ => { window.HandedOff=true; window.Close(); },null);
                        } catch (Exception e) {
                            string msg=e.Message;
                            ui.Post(_ => {
                                MessageBox.Show(window,"Не удалось обновить лоадер.\n\n"+msg,"Loader",MessageBoxButtons.OK,MessageBoxIcon.Warning);
                                window.HandedOff=false; window.Close();
                            },null);
                        }
                    }) { IsBackground = true };
                    job.SetApartmentState(ApartmentState.STA); job.Start();
                    window.ShowDialog();
                    // Exiting right away releases the executable, so the helper's WaitPid returns
                    // and the file swap can proceed.
                    if(window.HandedOff) Environment.Exit(0);
                }
            } catch { /* updater is best-effort; never break launch */ }
        }
    }
}
