/*
 * Lists the reasons an export can fail and the exception that carries one to the host. ErrorCode
 * stays readable whatever message is given, and the constructor taking only a code uses the code's
 * name as the message, so ErrorCode.duplicates gives "duplicates".
 */
namespace BRAROZO.Common.Export
{
    public enum ErrorCode
    {
        login,
        loginAPIDisabled,
        loginPasswordExpired,
        queryMetadataEntities,
        queryMetadataEntitiesDetails,
        queryMetadataFields,
        invalidFieldName,
        createEntity,
        requiredFieldMissing,
        duplicates,
        invalidEmailAddress,
        queryEntityId
    }

    /// <summary>
    /// An export failure; the host reads ErrorCode to tell the user what went wrong.
    /// </summary>
    public class Exception : System.Exception
    {
        public Exception(string message, ErrorCode code) : base(message)
        {
            _errorCode = code;
        }

        public Exception(ErrorCode code) : base(code.ToString())
        {
            _errorCode = code;
        }

        private readonly ErrorCode _errorCode;
        public ErrorCode ErrorCode
        {
            get { return _errorCode; }
        }
    }
}
