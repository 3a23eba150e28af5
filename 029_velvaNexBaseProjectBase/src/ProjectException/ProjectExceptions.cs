using System;

namespace velvaNex.Base.ProjectBase.ProjectException
{
    /// <summary>
    /// A required value or setting is missing.
    /// </summary>
    public class ExceptionNullReference : Exception
    {
        public ExceptionNullReference(string paramMessage) : base(paramMessage) { }
    }

    /// <summary>
    /// A generic type argument is not a CDO class.
    /// </summary>
    public class PolymorphismReferenceException : Exception
    {
        public PolymorphismReferenceException(string paramMessage) : base(paramMessage) { }
    }

    /// <summary>
    /// An index or length lies outside the value.
    /// </summary>
    public class ExceptionArgumentOutOfRange : Exception
    {
        public ExceptionArgumentOutOfRange(string paramMessage) : base(paramMessage) { }
    }
}
