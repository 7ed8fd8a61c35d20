/*
 * Holds the Salesforce login settings (username, security token, remember flag and encrypted
 * password) in one shared instance backed by the application's user settings. Load copies the
 * settings into the base fields, then decrypts the password. Save writes them back, stores either
 * the encrypted password or an encrypted not-remember marker, and persists everything.
 */
using BRAROZO.Solnevio.Data;

namespace BRAROZO.Solnevio.Export
{
    namespace Salesforce
    {
        public class Config : BRAROZO.Common.Export.ConfigAbstract
        {
            private static Config _instance;

            private Config(string cryptoKey) : base(cryptoKey)
            {
            }

            /// <summary>
            /// Only the first call's key is used; later calls return the existing instance and
            /// ignore their argument.
            /// </summary>
            public static Config GetInstance(string cryptoKey)
            {
                if (_instance == null)
                {
                    _instance = new Config(cryptoKey);
                }
                return _instance;
            }

            protected override void _loadPassword()
            {
                // When the decrypted value equals the not-remember marker, _password keeps
                // whatever value it already held.
                if (BRAROZO.Common.Encryption.DecryptString(global::Salesforce.Properties.Settings.Default.password, _cryptoKey) != _notRemember)
                {
                    _password = BRAROZO.Common.Encryption.DecryptString(global::Salesforce.Properties.Settings.Default.password, _cryptoKey);
                }
            }

            protected override void _savePassword()
            {
                if (RememberPsw)
                {
                    global::Salesforce.Properties.Settings.Default.password = BRAROZO.Common.Encryption.EncryptString(_password, _cryptoKey);
                }
                else
                {
                    // The encrypted marker lets _loadPassword recognise later that no password was
                    // kept.
                    global::Salesforce.Properties.Settings.Default.password = BRAROZO.Common.Encryption.EncryptString(_notRemember, _cryptoKey);
                }
            }

            public override void Save()
            {
                global::Salesforce.Properties.Settings.Default.username = _username;
                global::Salesforce.Properties.Settings.Default.token = _securityToken;
                global::Salesforce.Properties.Settings.Default.rememberPsw = RememberPsw;                
                // The password must be stored before Settings.Save so that it is persisted with
                // the other values.
                _savePassword();                
                global::Salesforce.Properties.Settings.Default.Save();
            }

            public override bool Configured()
            {
                return (_password.Length > 0 && _username.Length > 0 && _securityToken.Length > 0);
            }

            public override void Load()
            {
                _username = global::Salesforce.Properties.Settings.Default.username;
                RememberPsw = global::Salesforce.Properties.Settings.Default.rememberPsw;
                _securityToken = global::Salesforce.Properties.Settings.Default.token;
                // The decision here rests on the stored marker, not on the RememberPsw value read
                // above.
                _loadPassword();                
            }
        }

    }
}
