' Writes formatted messages to the console. Warnings and errors also get a prefix and are kept,
' one line each, in separate in-memory buffers that can be read back whole or cleared.
Imports System
Imports System.Text
Imports System.Diagnostics

''' <summary>
''' Helper for logging to the console
''' </summary>
Public Class LogManager
    Private _warningCache As StringBuilder = New StringBuilder()
    Private _errorCache As StringBuilder = New StringBuilder()

    Public Function GetAllWarnings() As String
        Return _warningCache.ToString()
    End Function

    Public Function GetAllErrors() As String
        Return _errorCache.ToString()
    End Function

    Public Sub ClearWarnings()
        ' Setting the length to zero empties the buffer but keeps its capacity.
        _warningCache.Length = 0
    End Sub

    Public Sub ClearErrors()
        _errorCache.Length = 0
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
     Public Sub Log(ByVal message As String, ByVal ParamArray args() As Object)
        Console.WriteLine(message, args)
    End Sub


    <System.Diagnostics.DebuggerStepThrough()> _
    Public Sub LogWarning(ByVal message As String, ByVal ParamArray args() As Object)
		' The prefix becomes part of the format string, so LogWarning("{0} missing", "x") prints
		' and caches "WARNING: x missing".
		Dim s As String = String.Format("WARNING: " & message, args)
        Console.WriteLine(s)
        _warningCache.AppendLine(s)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Public Sub LogError(ByVal message As String, ByVal ParamArray args() As Object)
        Dim s As String = String.Format("ERROR: " & message, args)
        Console.WriteLine(s)
        _errorCache.AppendLine(s)
    End Sub

End Class
