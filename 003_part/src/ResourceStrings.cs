/// <summary>
/// Texts of the log entries written by FileAndConsoleLogger.
/// </summary>
internal static partial class ResourceStrings
{
	internal const string VerboseLogEntry = "INFO: ";
	internal const string ErrorLogEntry = "ERROR: ";
	internal const string ExceptionType = "Error: {0}";
	internal const string ExceptionMessage = "Message: {0}";
	internal const string ExceptionTrace = "Stack trace:";
	internal const string InnerException = "Inner exception:";
}
