/*
 * Analysis exception that carries a numeric error code alongside its message. The code comes from
 * a Flag when the exception is built from one and is restored from serialization data. In every
 * other case it stays at Flag.DefaultCode.
 */
using System;
using System.Runtime.Serialization;
using System.Security.Permissions;

namespace Agilent.Bioanalyzer.Analysis.Types
{
    /// <summary>
    ///   Class for collecting analysis exceptions.
    /// </summary>
    [Serializable]
    public class AnalysisException : Exception
    {
        private readonly int errorCode = Flag.DefaultCode;

        public AnalysisException()
        {
        }

        public AnalysisException(Flag flag)
            : base(flag.Description)
        {
            errorCode = flag.Code;
        }

        public AnalysisException(string message)
            : base(message)
        {
        }

        public AnalysisException(string message, Exception innerException)
            : base(message, innerException)
        {
        }

        protected AnalysisException(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
            if (info == null)
                throw new ArgumentNullException("info");
            // The "ErrorCode" key must match the one GetObjectData writes, or GetInt32 throws a
            // SerializationException.
            errorCode = info.GetInt32("ErrorCode");
        }

        public int ErrorCode
        {
            get { return errorCode; }
        }

        [SecurityPermissionAttribute(SecurityAction.Demand, SerializationFormatter = true)]
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            if (info == null)
                throw new ArgumentNullException("info");
            info.AddValue("ErrorCode", errorCode);
            // The code is added before the base data, and the base then fills in the message, the
            // inner exception and the other standard fields.
            base.GetObjectData(info, context);
        }
    }
}
