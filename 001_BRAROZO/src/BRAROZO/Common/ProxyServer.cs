/*
 * Finds the current user's proxy in the Internet Settings registry key. When ProxyEnable is set
 * and ProxyServer parses, it returns true with the host and port in the ref arguments. Otherwise
 * it returns false with the reason in log, and address and port keep the values they had.
 */
using System;
using Microsoft.Win32;

namespace BRAROZO
{
    /// <summary>
    /// Reads the proxy that the current user's Internet Settings name.
    /// </summary>
    public class ProxyServer
    {
        private const string _internetSettingsKey = @"Software\Microsoft\Windows\CurrentVersion\Internet Settings";

        public static bool Get(ref string address, ref ValueType port, ref string log)
        {
            using (RegistryKey key = Registry.CurrentUser.OpenSubKey(_internetSettingsKey))
            {
                if (null == key)
                {
                    log = "No Internet Settings in the registry";
                    return false;
                }
                // A missing ProxyEnable value counts as 0, meaning off.
                if (0 == Convert.ToInt32(key.GetValue("ProxyEnable", 0)))
                {
                    log = "No proxy enabled";
                    return false;
                }
                string server = key.GetValue("ProxyServer", "") as string ?? "";

                // Either "host:port" for every protocol, or "http=host:port;https=host:port".
                string entry = server;
                // The last http= entry wins, so "http=proxy:3128;https=secure:443" gives
                // "proxy:3128". A list without an http= entry keeps its '=' and is refused below.
                foreach (string part in server.Split(';'))
                {
                    if (part.StartsWith("http=", StringComparison.OrdinalIgnoreCase))
                        entry = part.Substring(5);
                }
                // Splits at the last colon. colon <= 0 refuses a value with no colon, or with no
                // host as in ":8080".
                int colon = entry.LastIndexOf(':');
                int portNumber;
                if (colon <= 0 || entry.Contains("=") || !int.TryParse(entry.Substring(colon + 1), out portNumber))
                {
                    log = "Proxy enabled, but its setting cannot be read: " + server;
                    return false;
                }
                address = entry.Substring(0, colon);
                port = portNumber;
                return true;
            }
        }
    }
}
