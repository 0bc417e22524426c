/*
 * Verifies RSA-signed release envelopes before a game package or a loader update is trusted. Each
 * envelope holds a base64 payload and a base64 signature. The payload is checked against a public
 * key of 3072 bits or more, read from the assembly's embedded ReleasePublicKey.xml, and is then
 * decoded as strict UTF-8 JSON. A game manifest must match the game record field by field, while a
 * loader manifest is returned to the caller once its kind, expiry, size and version pass. Both
 * paths end by requiring a 64-character lowercase hex digest, and any failure is rethrown as one
 * generic exception, which drops the original cause.
 */
using System;
using System.Net.Http;
using System.Net.Http.Headers;
using System.IO;
using System.IO.Compression;
using System.Collections.Generic; using System.Collections; using System.Runtime.InteropServices;
using System.Diagnostics; using Microsoft.Win32;
using System.Text;
using System.Windows.Forms;
using System.Web.Script.Serialization;
using System.Runtime.CompilerServices;
using Microsoft.Web.WebView2.Core;
using System.Security.Cryptography;
using System.Security.AccessControl;
using System.Security.Principal;
using System.Reflection;
using System.ServiceProcess;
using System.Management;

namespace GameLoader {
    internal static class ReleaseIntegrity {
        /// <summary>
        /// Throws before any verification if the key resource is missing; otherwise the key XML is
        /// handed to VerifyEnvelope as text.
        /// </summary>
        internal static void Verify(Dictionary<string,object> game,Dictionary<string,object> envelope){using (Stream s=Assembly.GetExecutingAssembly().GetManifestResourceStream("ReleasePublicKey.xml")){if(s==null)throw new Exception("В лоадере отсутствует ключ проверки обновлений");using(var r=new StreamReader(s))VerifyEnvelope(game,envelope,r.ReadToEnd());}}
        internal static void VerifyEnvelope(Dictionary<string,object> game,Dictionary<string,object> envelope,string publicKey){try{
            string payloadText=Json.Str(envelope,"payload"), signatureText=Json.Str(envelope,"signature");
            // These caps limit the base64 text before it is decoded, and an empty payload is
            // rejected.
            if(payloadText.Length==0||payloadText.Length>8192||signatureText.Length>1024)throw new Exception();
            byte[] payload=Convert.FromBase64String(payloadText), signature=Convert.FromBase64String(signatureText);
            // With PersistKeyInCsp false, the imported key stays out of the machine key store. A
            // key that is too small fails the same way as a bad signature.
            using(var rsa=new RSACryptoServiceProvider()){rsa.PersistKeyInCsp=false;rsa.FromXmlString(publicKey);if(rsa.KeySize<3072||!rsa.VerifyData(payload,"SHA256",signature))throw new Exception();}
            var manifest=Json.Obj(Json.Parse(new UTF8Encoding(false,true).GetString(payload)));
            long now=(long)(DateTime.UtcNow-new DateTime(1970,1,1)).TotalSeconds;
            // expires_at is in Unix seconds, so a manifest that expires in the current second is
            // already rejected.
            if(Json.Long(manifest,"schema")!=1||Json.Long(manifest,"expires_at")<=now)throw new Exception();
            // Each field must be positive and equal in both records: id 7 in both passes, while 0
            // in both fails.
            foreach(string key in new string[]{"id","package_size"}) if(Json.Long(manifest,key)<=0||Json.Long(manifest,key)!=Json.Long(game,key))throw new Exception();
            // Fields are compared ordinally, so a difference in case fails.
            foreach(string key in new string[]{"steam_appid","version","entry_file","runtime_protocol","launch_args","package_sha256"}) if(!string.Equals(Json.Str(manifest,key),Json.Str(game,key),StringComparison.Ordinal))throw new Exception();
            if(Json.Bool(manifest,"run_steam")!=Json.Bool(game,"run_steam"))throw new Exception();
            // This is the game's digest, which was already required above to equal the signed one.
            ValidateDigest(Json.Str(game,"package_sha256"));
        }catch{throw new Exception("Подпись сборки недействительна или устарела. Обновите лоадер или обратитесь в поддержку.");}}
        internal static Dictionary<string,object> VerifyLoader(Dictionary<string,object> envelope){try{
            byte[] payload=Convert.FromBase64String(Json.Str(envelope,"payload"));
            // This cap applies to decoded bytes, unlike the text caps in VerifyEnvelope.
            if(payload.Length>6144)throw new Exception();
            using(Stream s=Assembly.GetExecutingAssembly().GetManifestResourceStream("ReleasePublicKey.xml"))using(var r=new StreamReader(s))using(var rsa=new RSACryptoServiceProvider()){rsa.PersistKeyInCsp=false;rsa.FromXmlString(r.ReadToEnd());if(rsa.KeySize<3072||!rsa.VerifyData(payload,"SHA256",Convert.FromBase64String(Json.Str(envelope,"signature"))))throw new Exception();}
            var m=Json.Obj(Json.Parse(new UTF8Encoding(false,true).GetString(payload)));
            long now=(long)(DateTime.UtcNow-new DateTime(1970,1,1)).TotalSeconds;
            // size must lie between 1 and 64 MiB, which is 67108864 bytes.
            if(Json.Long(m,"schema")!=1||Json.Str(m,"kind")!="loader"||Json.Long(m,"expires_at")<=now||Json.Long(m,"size")<=0||Json.Long(m,"size")>67108864||Json.Str(m,"version").Length==0)throw new Exception();
            ValidateDigest(Json.Str(m,"sha256"));return m;
        }catch{throw new Exception("Подпись лоадера недействительна или устарела");}}
        /// <summary>
        /// Only 0-9 and a-f pass, so uppercase hex is rejected.
        /// </summary>
        internal static void ValidateDigest(string digest){if(digest.Length!=64)throw new Exception("Сервер не предоставил контрольную сумму сборки");foreach(char c in digest)if(!((c>='0'&&c<='9')||(c>='a'&&c<='f')))throw new Exception("Некорректная контрольная сумма сборки");}
    }
}
