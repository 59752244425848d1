namespace BraviVan.Models
{
    /// <summary>
    /// An error meant for the user: the message box shows only its (HTML) message.
    /// </summary>
    public class MyException : Exception
    {
        public MyException(string message) : base(message) { }
    }
    /// <summary>
    /// The API answered 557: the record does not exist.
    /// </summary>
    public class MyNotFoundException : MyException
    {
        public MyNotFoundException(string message) : base(message) { }
    }
    /// <summary>
    /// Validation errors per property of one entity; EntityString carries the server's entity JSON
    /// after a concurrency conflict.
    /// </summary>
    public class MyValidationException : Exception
    {
        public MyValidationException(string entityName, Dictionary<string, string[]> validationErrors)
            : base(entityName)
        {
            EntityName = entityName;
            ValidationErrors = validationErrors;
        }
        public string EntityName { get; }
        public Dictionary<string, string[]> ValidationErrors { get; }
        public string EntityString { get; set; }
    }
    /// <summary>
    /// Names of the keys the data API's errors are reported under.
    /// </summary>
    public class ResultError
    {
        public enum Source
        {
            ConcurrencyException
        }
    }
}
