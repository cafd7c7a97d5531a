using System;

/// <summary>
/// Message sink of the level patcher; FileAndConsoleLogger writes to the console and the log file.
/// </summary>
public interface ILogger
{
	void WriteLine(string msg, params object[] args);
	void LogInfo(string msg, params object[] args);
	void LogError(string msg, params object[] args);
	void LogException(Exception e);
}
