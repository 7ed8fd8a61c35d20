/*
 * Writes two sections to a temporary INI file and reads them back, then deletes the file. Section
 * and key names match in any case, and a second write to Login/User replaces both the value and
 * the key's spelling while the section keeps its first spelling. A missing key returns false with
 * an empty value, and the file text is checked exactly.
 */
using System.IO;
using BRAROZO.Common;
using Xunit;

namespace BRAROZO.Tests
{
    public class IniFileTests
    {
        [Fact]
        public void WrittenValuesReadBackAndReplace()
        {
            string path = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + ".ini");
            try
            {
                IniFile ini = new IniFile(path);
                ini.IniWriteValue("Login", "User", "anne");
                ini.IniWriteValue("Window", "Width", "640");
                ini.IniWriteValue("login", "USER", "bob");

                string value;
                Assert.True(ini.IniReadValue("Login", "User", out value));
                Assert.Equal("bob", value);
                Assert.True(ini.IniReadValue("WINDOW", "width", out value));
                Assert.Equal("640", value);
                Assert.False(ini.IniReadValue("Login", "Password", out value));
                Assert.Equal("", value);
                Assert.Equal("[Login]\nUSER=bob\n[Window]\nWidth=640\n", File.ReadAllText(path));
            }
            finally
            {
                File.Delete(path);
            }
        }
    }
}
