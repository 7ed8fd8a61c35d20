/*
 * Saves a login with RememberPsw set, checks that the stored password setting is not the plain
 * password, then reloads the settings and expects Load to give back every value. It then saves
 * without RememberPsw and expects three things: the stored setting no longer contains the
 * password, Load gives an empty password, and Configured turns false.
 */
using BRAROZO.Solnevio.Export.Salesforce;
using Xunit;

namespace BRAROZO.Tests
{
    public class ConfigTests
    {
        private const string Key = "0123456789abcdefghijklmn";

        [Fact]
        public void SavedLoginComesBackAndThePasswordOnlyWhenRemembered()
        {
            Config config = Config.GetInstance(Key);
            config.Username = "anne@example.com";
            config.Password = "s3cret";
            config.SecurityToken = "TOKEN1";
            config.RememberPsw = true;
            config.Save();
            Assert.NotEqual("s3cret", global::Salesforce.Properties.Settings.Default.password);

            // Reload drops the in-memory setting values, so the Load that follows can only pass on
            // what Save wrote to the stored settings.
            global::Salesforce.Properties.Settings.Default.Reload();
            config.Username = config.Password = config.SecurityToken = "";
            config.Load();
            Assert.Equal("anne@example.com", config.Username);
            Assert.Equal("s3cret", config.Password);
            Assert.Equal("TOKEN1", config.SecurityToken);
            Assert.True(config.RememberPsw);
            Assert.True(config.Configured());

            config.RememberPsw = false;
            config.Save();
            Assert.DoesNotContain("s3cret", global::Salesforce.Properties.Settings.Default.password);
            global::Salesforce.Properties.Settings.Default.Reload();
            config.Password = "";
            config.Load();
            Assert.False(config.RememberPsw);
            Assert.Equal("", config.Password);
            Assert.False(config.Configured());
        }
    }
}
