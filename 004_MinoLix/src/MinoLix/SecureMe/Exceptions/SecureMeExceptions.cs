namespace MinoLix.SecureMe.Exceptions
{
    using System;
    using System.Data.SqlClient;

    /// <summary>
    /// Base of the component's own exceptions.
    /// </summary>
    public class SecureMeException : Exception
    {
        public SecureMeException(string message) : base(message) { }

        public SecureMeException(string message, Exception inner) : base(message, inner) { }
    }

    /// <summary>
    /// An authorization with the same Id or Name is already registered.
    /// </summary>
    public class AuthorizationAlreadyExistsException : SecureMeException
    {
        public AuthorizationAlreadyExistsException() : base(typeof(AuthorizationAlreadyExistsException).Name) { }
    }

    /// <summary>
    /// The database could not be reached or refused the call.
    /// </summary>
    public class DataConnectionException : SecureMeException
    {
        public DataConnectionException(SqlException inner) : base(inner.Message, inner) { }
    }

    /// <summary>
    /// A statement failed on the database.
    /// </summary>
    public class QueryExecutionException : SecureMeException
    {
        public QueryExecutionException(SqlException inner) : base(inner.Message, inner) { }
    }

    public class UserRetrievalException : SecureMeException
    {
        public UserRetrievalException(string userName, SqlException inner) : base(userName + ": " + inner.Message, inner) { }
    }

    public class UserInsertionException : SecureMeException
    {
        public UserInsertionException(SqlException inner, string command) : base(inner.Message, inner) { }
    }

    public class UserUpdateException : SecureMeException
    {
        public UserUpdateException(SqlException inner) : base(inner.Message, inner) { }
    }
}
