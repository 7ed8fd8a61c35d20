namespace BRAROZO.Common.Export
{
    /// <summary>
    /// Login settings of an export target; the host fills them and hands them to Export.Connect.
    /// </summary>
    public abstract class ConfigAbstract
    {
        protected ConfigAbstract(string cryptoKey)
        {
            _cryptoKey = cryptoKey;
        }

        protected string _cryptoKey;
        protected string _username = "";
        protected string _password = "";
        protected string _securityToken = "";

        /// <summary>
        /// Stored, encrypted, in place of the password when it is not remembered.
        /// </summary>
        protected string _notRemember = "<password not remembered>";

        public bool RememberPsw;

        public string Username
        {
            get { return _username; }
            set { _username = value; }
        }

        public string Password
        {
            get { return _password; }
            set { _password = value; }
        }

        public string SecurityToken
        {
            get { return _securityToken; }
            set { _securityToken = value; }
        }

        public abstract void Load();
        public abstract void Save();
        public abstract bool Configured();

        protected abstract void _loadPassword();
        protected abstract void _savePassword();
    }
}
