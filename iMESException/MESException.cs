using System;

namespace iMESException
{
    /// <summary>The MES error: an error code and its message, raised by the data layer, the XML helpers and the clients.</summary>
    public class MESException : Exception
    {
        public MESException(string code, string message) : base(message)
        {
            ErrorCode = code;
        }

        public string ErrorCode { get; set; }
    }
}
