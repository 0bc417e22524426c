/*
 * Check looks for an update receipt in the current user's registry, reports it if the running
 * executable's hash matches, then asks the server whether an update is pending. Install fetches
 * the same request again, streams the file into a new temp folder, checks it against the manifest
 * metadata, and starts a copy of the running exe with --apply-loader-update. HandleArguments in
 * that copy waits for the old process, swaps the exe with a backup, writes the receipt and starts
 * the new exe with --cleanup-loader-update. That last run deletes the temp folder. The registry
 * receipt is the only state carried from one run to the next.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Net.Http;
using System.Security.Cryptography;
using System.Threading;
using System.Threading.Tasks;
using System.Windows.Forms;
using Microsoft.Win32;

namespace GameLoader {
  static class SelfUpdate {
    const string RegistryPath = "Software\\Hidden\\Loader";
    /// <summary>
    /// Holds "requestId:sha256". The apply step writes it and Check consumes it.
    /// </summary>
    const string Receipt = "LoaderUpdateReceipt";
    public static bool Busy;
    /// <summary>
    /// Hashes the whole file. Results are compared as plain strings against the manifest's sha256
    /// and the receipt, so all three must share Sys.Hex's text form.
    /// </summary>
    internal static string Digest(string path) {
      using (FileStream s = File.OpenRead(path)) using (SHA256 h = SHA256.Create()) return Sys.Hex(h.ComputeHash(s));
    }
    /// <summary>
    /// Because of the short-circuit, a file with the wrong length fails without being hashed.
    /// </summary>
    internal static void VerifyFile(string path, Dictionary<string, object> metadata) {
      if (new FileInfo(path).Length != Json.Long(metadata, "size") || Digest(path) != Json.Str(metadata, "sha256")) throw new Exception("Скачанный лоадер не совпал с подписанной сборкой");
    }
    public static async Task<object> Check(Api api) {
      using (RegistryKey key = Registry.CurrentUser.OpenSubKey(RegistryPath, true)) {
        string value = key == null ? "" : key.GetValue(Receipt, "") as string;
        // The receipt is reported only if it splits into exactly two parts and its hash equals the
        // running exe's. A request id containing ':' yields more parts, so that receipt is never
        // reported or removed. The value is deleted only after the POST completes without
        // throwing.
        if (!String.IsNullOrEmpty(value)) { var parts = value.Split(':'); if (parts.Length == 2 && parts[1] == Digest(Application.ExecutablePath)) { using (HttpResponseMessage complete = await api.AuthedPost("/api/v1/loader-update/complete", new { request_id = parts[0], digest = parts[1] }, 15000)) {} key.DeleteValue(Receipt, false); } }
      }
      string text;
      using (HttpResponseMessage response = await api.Authed("/api/v1/loader-update", 15000, false)) text = await response.Content.ReadAsStringAsync();
      var data = Json.Obj(Json.Parse(text));
      var update = data != null && data.ContainsKey("update") ? Json.Obj(data["update"]) : null;
      // Null means no update object was returned.
      if (update == null) return null;
      Dictionary<string, object> doc = Json.Obj(update["manifest"]);
      Dictionary<string, object> metadata = ReleaseIntegrity.VerifyLoader(doc);
      return new { request_id = Json.Str(update, "request_id"), version = Json.Str(metadata, "version"), size = Json.Long(metadata, "size") };
    }
    public static async Task Install(Api api, string requestId, Action<long,long> progress, CancellationToken shutdown) {
      // The random folder name keeps the "GameLoader.Update." prefix, which Cleanup requires
      // before it deletes anything.
      string directory = Path.Combine(Path.GetTempPath(), "GameLoader.Update." + Sys.Rand(16));
      Directory.CreateDirectory(directory);
      // This becomes true only after Process.Start succeeds. Any earlier failure or cancellation
      // removes the folder in finally. After the handover, the cleanup run owns the folder.
      bool handed = false;
      try {
        string text;
        using (HttpResponseMessage response = await api.Authed("/api/v1/loader-update", 15000, false)) text = await response.Content.ReadAsStringAsync();
        var data = Json.Obj(Json.Parse(text));
        var update = data != null && data.ContainsKey("update") ? Json.Obj(data["update"]) : null;
        // The update is fetched again so the install applies only to the request the caller was
        // shown.
        if (update == null || Json.Str(update,"request_id")!=requestId) throw new Exception("Запрос обновления больше не актуален");
        Dictionary<string, object> doc = Json.Obj(update["manifest"]);
        Dictionary<string, object> metadata = ReleaseIntegrity.VerifyLoader(doc);
        string target = Path.Combine(directory, "Loader.exe");
        long expected = Json.Long(metadata, "size"), received = 0;
        using (CancellationTokenSource timeout = CancellationTokenSource.CreateLinkedTokenSource(shutdown)) {
          timeout.CancelAfter(TimeSpan.FromMinutes(5));
          using (HttpResponseMessage response = await api.Authed("/api/v1/loader-update/" + Uri.EscapeDataString(requestId) + "/file", 15000, true))
          using (CancellationTokenRegistration cancellation = timeout.Token.Register(response.Dispose))
          using (Stream input = await response.Content.ReadAsStreamAsync())
          using (FileStream output = new FileStream(target, FileMode.CreateNew, FileAccess.Write)) {
            var buffer = new byte[1024 * 64];
            var clock = Stopwatch.StartNew();
            int read;
            while ((read = await input.ReadAsync(buffer, 0, buffer.Length, timeout.Token)) != 0) {
              received += read;
              // The download aborts before writing once the running total passes the signed size.
              // For example, with expected 1000, a chunk that brings the total to 1024 stops here.
              if (received > expected) throw new Exception("Размер лоадера превышает подписанную сборку");
              await output.WriteAsync(buffer, 0, read, timeout.Token);
              // Progress is reported about every 100 ms. The chunk that reaches exactly the
              // expected size is always reported.
              if (clock.ElapsedMilliseconds >= 100 || received == expected) { progress(received, expected); clock.Restart(); }
            }
          }
        }
        VerifyFile(target, metadata);
        // The manifest is stored beside the file so the updater can verify it again without the
        // network.
        File.WriteAllText(Path.Combine(directory, "manifest.json"), Json.Stringify(doc));
        File.Copy(Application.ExecutablePath, Path.Combine(directory, "updater.exe"));
        // A probe file in the install directory fails here, while cleanup still runs, if that
        // directory is not writable.
        string destination = Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), ".loader-write-" + Sys.Rand(8));
        using (FileStream probe = File.Create(destination)) { }
        // This is the last cancellation point before the handover.
        File.Delete(destination); shutdown.ThrowIfCancellationRequested();
        string updater = Path.Combine(directory, "updater.exe");
        var info = new ProcessStartInfo(updater, "--apply-loader-update " + Process.GetCurrentProcess().Id + " " + Quote(Application.ExecutablePath) + " " + Quote(requestId)) {
          UseShellExecute=false, CreateNoWindow=true, WorkingDirectory=directory
        };
        Process.Start(info);
        handed = true;
      } finally { if (!handed) Cleanup(directory); }
    }
    /// <summary>
    /// Double quotes are removed, not escaped, so each value stays a single argument.
    /// </summary>
    static string Quote(string argument) { return "\"" + argument.Replace("\"", "") + "\""; }
    public static bool HandleArguments(string[] args) {
      // Runs in the newly installed exe. A background task waits for the updater to exit and then
      // deletes the folder. Returning false lets normal startup continue.
      if (args.Length==3 && args[0]=="--cleanup-loader-update") {
        string cleanupDirectory = args[2];
        Task.Run(delegate { Wait(args[1]); Cleanup(cleanupDirectory); }); return false;
      }
      // True means the process ran the update and should exit. It is returned whether or not the
      // update succeeded.
      if (args.Length==0 || args[0]!="--apply-loader-update") return false;
      string backup=null, destination=null, newCopy=null; bool replaced=false;
      try {
        try {
          if (args.Length!=4) throw new Exception("Некорректная команда обновления");
          // Root is the temp folder, because updater.exe runs from there.
          string root=Path.GetDirectoryName(Application.ExecutablePath);
          string source=Path.Combine(root,"Loader.exe");
          var metadata=ReleaseIntegrity.VerifyLoader(Json.Obj(Json.Parse(File.ReadAllText(Path.Combine(root,"manifest.json")))));
          VerifyFile(source,metadata);
          destination=Path.GetFullPath(args[2]);
          if(!destination.EndsWith(".exe",StringComparison.OrdinalIgnoreCase)||destination==Application.ExecutablePath) throw new Exception("Некорректный путь лоадера");
          // Waits until the old process exits so its exe is unlocked.
          Wait(args[1]);
          newCopy=destination+"."+Sys.Rand(8)+".new"; backup=destination+"."+Sys.Rand(8)+".bak";
          // The copy sits beside the destination for File.Replace and is verified before the swap.
          // The old exe becomes the backup.
          File.Copy(source,newCopy); VerifyFile(newCopy,metadata); File.Replace(newCopy,destination,backup); replaced=true;
          using (RegistryKey key=Registry.CurrentUser.CreateSubKey(RegistryPath)) key.SetValue(Receipt,args[3]+":"+Json.Str(metadata,"sha256"));
          var info=new ProcessStartInfo(destination,"--cleanup-loader-update "+Process.GetCurrentProcess().Id+" "+Quote(root)){UseShellExecute=false,WorkingDirectory=Path.GetDirectoryName(destination)};
          Process.Start(info);
          try{File.Delete(backup);}catch{}
        } catch(Exception error) {
          // Rollback happens only if the swap succeeded.
          if(replaced && File.Exists(backup)) { try{File.Copy(backup,destination,true);File.Delete(backup);}catch{} }
          MessageBox.Show("Не удалось обновить лоадер. Запустите его снова.\n\n"+error.Message,"Loader",MessageBoxButtons.OK,MessageBoxIcon.Error);
        }
      } finally { if(newCopy!=null) try{File.Delete(newCopy);}catch{} }
      return true;
    }
    /// <summary>
    /// Rejects its own pid. An ArgumentException means the process is already gone, which counts as
    /// exited. A 30-second timeout throws.
    /// </summary>
    static void Wait(string value) { int id; if(!int.TryParse(value,out id) || id==Process.GetCurrentProcess().Id) throw new Exception("Некорректный процесс обновления"); try { using(Process process=Process.GetProcessById(id)) if(!process.WaitForExit(30000)) throw new Exception("Закройте старое окно лоадера и повторите обновление"); } catch(ArgumentException) { } }
    static void Cleanup(string directory) {
      string root=Path.GetFullPath(Path.GetTempPath()).TrimEnd(Path.DirectorySeparatorChar); directory=Path.GetFullPath(directory);
      // Proceeds only for an existing, non-reparse folder directly under temp with the expected
      // prefix.
      if(!String.Equals(Path.GetDirectoryName(directory),root,StringComparison.OrdinalIgnoreCase) || !Path.GetFileName(directory).StartsWith("GameLoader.Update.",StringComparison.Ordinal) || !Directory.Exists(directory) || (File.GetAttributes(directory)&FileAttributes.ReparsePoint)!=0) return;
      foreach(string name in new[]{"Loader.exe","updater.exe","manifest.json"}) { try{File.Delete(Path.Combine(directory,name));}catch{} }
      // Fails silently if any unknown file remains.
      try{Directory.Delete(directory);}catch{}
    }
  }
}
