/*
 * Exposes static exception-logging and error-reset methods whose bodies are empty, so calling them
 * has no effect; the private constructor prevents creating instances.
 */
using System;

[global::System.ComponentModel.EditorBrowsable(global::System.ComponentModel.EditorBrowsableState.Never)]
[global::Microsoft.VisualBasic.CompilerServices.StandardModule]
[global::System.Diagnostics.DebuggerNonUserCode]
internal sealed class ErrorHandler
{
    private ErrorHandler()
    {
    }
    public static void LogException(Exception exception)
    {
    }
    public static void LogExceptionWithCode(Exception exception, int lineNumber)
    {
    }
    public static void ResetError()
    {
    }
}
