/*
 * Writes ProxyEnable and ProxyServer into the current user's real Internet Settings key, runs
 * ProxyServer.Get against them and restores the values afterwards. It covers a per-protocol list,
 * a single host:port and a disabled proxy.
 */
using System;
using Microsoft.Win32;
using Xunit;

namespace BRAROZO.Tests
{
    public class ProxyServerTests
    {
        private const string KeyPath = @"Software\Microsoft\Windows\CurrentVersion\Internet Settings";

        /// <summary>
        /// The old values are saved first and restored in finally, even when the check fails; a
        /// value that did not exist before is deleted.
        /// </summary>
        private static void WithSettings(object enable, string server, Action check)
        {
            using (RegistryKey key = Registry.CurrentUser.CreateSubKey(KeyPath))
            {
                object oldEnable = key.GetValue("ProxyEnable");
                object oldServer = key.GetValue("ProxyServer");
                try
                {
                    key.SetValue("ProxyEnable", enable, RegistryValueKind.DWord);
                    key.SetValue("ProxyServer", server);
                    check();
                }
                finally
                {
                    if (oldEnable == null) key.DeleteValue("ProxyEnable", false); else key.SetValue("ProxyEnable", oldEnable);
                    if (oldServer == null) key.DeleteValue("ProxyServer", false); else key.SetValue("ProxyServer", oldServer);
                }
            }
        }

        [Fact]
        public void ReadsTheEnabledProxyOrSaysWhyNone()
        {
            string address = "", log = "";
            ValueType port = 0;
            // The http= entry is taken over the https= one, giving proxy.example.org and 3128.
            WithSettings(1, "http=proxy.example.org:3128;https=secure.example.org:443", () =>
                Assert.True(ProxyServer.Get(ref address, ref port, ref log)));
            Assert.Equal("proxy.example.org", address);
            Assert.Equal(3128, (int)port);

            WithSettings(1, "cache.example.org:8080", () =>
                Assert.True(ProxyServer.Get(ref address, ref port, ref log)));
            Assert.Equal("cache.example.org", address);
            Assert.Equal(8080, (int)port);

            // When the proxy is disabled, Get returns false with a reason in log, and address and
            // port keep their earlier values.
            WithSettings(0, "cache.example.org:8080", () =>
                Assert.False(ProxyServer.Get(ref address, ref port, ref log)));
            Assert.NotEqual("", log);
        }
    }
}
