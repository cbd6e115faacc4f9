using System;

namespace MileLio.Commons.Exceptions
{
    /// <summary>
    /// How the user is told of a BusinessException.
    /// </summary>
    public enum ExceptionType
    {
        Warning,
        ConError,
        ALARM
    }

    /// <summary>
    /// A rule of the business that the operation breaks; its message is meant for the user.
    /// </summary>
    public class BusinessException : Exception
    {
        public ExceptionType ExceptionType { get; private set; }

        public BusinessException(string message) : base(message) { }

        public BusinessException(string message, ExceptionType exceptionType) : base(message)
        {
            this.ExceptionType = exceptionType;
        }
    }

    /// <summary>
    /// A state the calling code should have prevented: a fault of the program, not of the user.
    /// </summary>
    public class ErrorDeProgramacionException : Exception
    {
        public ErrorDeProgramacionException(string message) : base(message) { }
    }
}
