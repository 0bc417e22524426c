/*
 * Holds the key and product from the last successful check and works out which editions they
 * unlock. Set takes the key and the KeyInfo from DravonixApi and derives two exclusive access
 * flags, and Clear returns everything to the empty state. Payload builds the summary from that
 * state: a masked key and one entry per unlocked edition. IsValidKey is a static format check that
 * does not touch the state.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace GameLoader
{
    /// <summary>
    /// Сессия авторизованного ключа: продукт ключа и доступные ему
    /// игры ROB RUN (Release / Beta).
    /// </summary>
    internal sealed class DravonixSession
    {
        private string activeKey = "";
        private string activeProduct = "";
        private bool hasRelease;
        private bool hasBeta;

        public string Key { get { return activeKey; } }
        public string Product { get { return activeProduct; } }
        public bool HasReleaseAccess { get { return hasRelease; } }
        public bool HasBetaAccess { get { return hasBeta; } }

        public void Set(string key, DravonixApi.KeyInfo info)
        {
            activeKey = key ?? "";
            activeProduct = info != null && info.Product != null ? info.Product.Trim() : "";
            // Beta is granted only for an exact case-insensitive match with the beta product name,
            // so at most one of the two flags ends up true.
            hasBeta = string.Equals(activeProduct, "ROB RUN Beta", StringComparison.OrdinalIgnoreCase);
            // Release is granted for the exact base name, or for any name that contains it but
            // does not contain "beta". The base name with an edition suffix therefore unlocks
            // release, while any other name containing "beta" unlocks nothing.
            hasRelease = !hasBeta && !string.IsNullOrEmpty(activeProduct)
                && (string.Equals(activeProduct, "ROB RUN", StringComparison.OrdinalIgnoreCase)
                    || (activeProduct.IndexOf("ROB RUN", StringComparison.OrdinalIgnoreCase) >= 0
                        && activeProduct.IndexOf("beta", StringComparison.OrdinalIgnoreCase) < 0));
        }

        public void Clear()
        {
            activeKey = "";
            activeProduct = "";
            hasRelease = false;
            hasBeta = false;
        }

        public static bool IsValidKey(string key)
        {
            if (string.IsNullOrEmpty(key)) return false;
            // Accepts 4 to 128 ASCII letters, digits and hyphens: "AB-12" passes, while "AB_12"
            // and "AB1" fail.
            if (key.Length < 4 || key.Length > 128) return false;
            return key.All(c =>
                (c >= 'A' && c <= 'Z') || (c >= 'a' && c <= 'z')
                || (c >= '0' && c <= '9') || c == '-');
        }

        private static string MaskKey(string key)
        {
            if (string.IsNullOrEmpty(key)) return "";
            // A key with two or more hyphens keeps its first and last groups, so "AAAA-BBBB-CCCC"
            // becomes "AAAA-****-CCCC". Any other key of up to eight characters is fully hidden,
            // and a longer one keeps four characters at each end, so "ABCDEFGHIJ" becomes
            // "ABCD****GHIJ".
            string[] parts = key.Split('-');
            if (parts.Length >= 3)
            {
                for (int i = 1; i < parts.Length - 1; i++) parts[i] = "****";
                return string.Join("-", parts);
            }
            if (key.Length <= 8) return "****";
            return key.Substring(0, 4) + "****" + key.Substring(key.Length - 4);
        }

        /// <summary>
        /// Returns a fresh dictionary on every call, so changing one payload never affects a later
        /// one.
        /// </summary>
        private static Dictionary<string, object> ReleaseGame()
        {
            return new Dictionary<string, object>
            {
                { "id", 471L },
                { "name", "ROB RUN" },
                { "description", "Криминальная песочница: грабежи, клановые войны, захват территорий." },
                { "steam_appid", "4262460" },
                { "image_url", "art/4262460.jpg" },
                { "version", "Release" },
                { "entry_file", "" },
                { "launch_args", "" },
                { "runtime_protocol", "dravonix-v1" },
                { "run_steam", false },
                { "has_package", false },
                { "package_size", 0L },
            };
        }

        private static Dictionary<string, object> BetaGame()
        {
            return new Dictionary<string, object>
            {
                { "id", 470L },
                { "name", "ROB RUN Beta" },
                { "description", "Криминальная песочница: грабежи, клановые войны, захват территорий." },
                { "steam_appid", "4262460" },
                { "image_url", "art/4262460.jpg" },
                { "version", "Beta" },
                { "entry_file", "" },
                { "launch_args", "" },
                { "runtime_protocol", "dravonix-v1" },
                { "run_steam", false },
                { "has_package", false },
                { "package_size", 0L },
            };
        }

        /// <summary>
        /// With no Set since the last Clear, this gives an empty key and an empty games array. At
        /// most one game is listed, because the two flags are exclusive.
        /// </summary>
        public Dictionary<string, object> Payload()
        {
            List<object> games = new List<object>();
            if (hasRelease) games.Add(ReleaseGame());
            if (hasBeta) games.Add(BetaGame());
            return new Dictionary<string, object>
            {
                { "key", MaskKey(activeKey) },
                { "games", games.ToArray() }
            };
        }
    }
}
