using System;
using System.IO;

/// <summary>
/// Logger implementation that writes to a file and/or the console
/// </summary>
public sealed class FileAndConsoleLogger : ILogger
{
	private StreamWriter writer = null;

	/// <summary>
	/// Default constructor
	/// </summary>
	public FileAndConsoleLogger()
	{
	}

	/// <summary>
	/// Open the log file.
	/// </summary>
	/// <param name="fileName">Name of the log file</param>
	public bool OpenLog(string fileName)
	{
		try
		{
			// The second argument true appends to an existing file instead of overwriting it.
			StreamWriter opened = new StreamWriter(fileName, true);
			// A log already open is closed only once the new one is open.
			Close();
			writer = opened;
		}
		catch (Exception)
		{
			// writer stays as it was if the constructor throws, so this reaches the console and
			// any earlier log.
			LogError("Couldn't open log file {0}", fileName);
			return false;
		}
		return true;
	}


	/// <summary>
	/// Close the open log file
	/// </summary>
	public void Close()
	{
		if (writer != null)
		{
			writer.Close();
			// Cleared so later output goes to the console only, and a second Close does nothing.
			writer = null;
		}
	}

	/// <summary>
	/// Writes message to the console
	/// </summary>
	/// <param name="msg">Message to write</param>
	public void Write(string msg)
	{
		Console.Write(msg);
	}

	/// <summary>
	/// Writes message to the console and, if open, the log file
	/// </summary>
	/// <param name="msg">Message to write</param>
	/// <param name="args">Optional args</param>
	public void WriteLine(string msg, params object[] args)
	{
		// Braces in msg are parsed as placeholders even with no args, so literal braces must be
		// doubled.
		msg = String.Format(msg, args);
		Console.WriteLine(msg);
		if (writer != null)
			writer.WriteLine(msg);
	}

	/// <summary>
	/// Writes an informational message to the console and, if open, the log file
	/// </summary>
	/// <param name="msg">Message to write</param>
	/// <param name="args">Optional args</param>
	public void LogInfo(string msg, params object[] args)
	{
		WriteLine(ResourceStrings.VerboseLogEntry + msg, args);
	}


	/// <summary>
	/// A general error handler. Prints the error and saves it to the log file if one is open.
	/// </summary>
	/// <param name="msg">The error message to display</param>
	/// <param name="args">Optional input data</param>
	public void LogError(string msg, params object[] args)
	{
		msg = String.Format(ResourceStrings.ErrorLogEntry + msg, args);
		Console.Error.WriteLine(msg);
		if (writer != null)
			writer.WriteLine(msg);
	}

	/// <summary>
	/// Logs an exception and its inner exceptions as errors.
	/// </summary>
	/// <param name="e">The exception to report</param>
	public void LogException(Exception e)
	{
		// Walks from the outermost exception inward and stops at the first one with no inner
		// exception.
		while (true)
		{
			LogError(ResourceStrings.ExceptionType, e.GetType());
			LogError(ResourceStrings.ExceptionMessage, e.Message);
			LogError(ResourceStrings.ExceptionTrace);
			LogError(e.StackTrace);

			if (e.InnerException == null)
				break;

			LogError(ResourceStrings.InnerException);
			e = e.InnerException;
		}
	}
}
