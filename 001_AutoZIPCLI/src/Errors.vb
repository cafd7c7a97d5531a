' Turns a message or an exception chain into one logged error and then ends the process with exit
' code 255. Every overload funnels into the single-string version, so no call returns to its
' caller. The exception overloads build a report that starts with the caller's text. It then adds
' one block per exception level, and can pass each stack trace through a StringPatcher first.
Imports System.Text
Imports System.Reflection

Public Class Errors

    Public Shared Sub ErrorMessage(ByVal Message As String)

        Common.LOG.LogError("{0}", Message)

        ' Ends the process, so code after any ErrorMessage call never runs.
        Environment.Exit(255)
    End Sub

    Public Shared Sub ErrorMessage(ByVal Format As String, ByVal ParamArray args() As Object)
        ErrorMessage(String.Format(Format, args))
    End Sub

    Public Shared Sub ErrorMessage(ByVal ex As Exception, ByVal Format As String, ByVal ParamArray args() As Object)
        ErrorMessage(ex, String.Format(Format, args))
    End Sub

    Public Shared Sub ErrorMessage(ByVal ex As Exception)
        ErrorMessage(ex, "")
    End Sub

    Public Shared Sub ErrorMessage(ByVal ex As Exception, ByVal Messaggio As String)
        ErrorMessage(ex, Messaggio, CType(Nothing, StringPatcher))
    End Sub

    Public Shared Sub ErrorMessage(ByVal ex As Exception, ByVal Messaggio As String, ByVal patcher As StringPatcher)
        Dim sb As New StringBuilder(500)

        sb.Append("Runtime error: " + vbCrLf)
        sb.Append(Messaggio)

        ' Only one wrapping level is removed, and the reflection wrapper itself is left out of the
        ' report.
        If TypeOf (ex) Is TargetInvocationException Then
            If ex.InnerException IsNot Nothing Then
                ex = ex.InnerException
            End If
        End If

        Do
            sb.Append(vbCrLf)
            sb.Append("--------------------------------------------------" + vbCrLf)
            sb.AppendFormat("Error: {0}{1}", ex.GetType().ToString(), vbCrLf)
            sb.AppendFormat("Message: {0}{1}", ex.Message, vbCrLf)
            If patcher Is Nothing Then
                sb.AppendFormat("Stack trace: {1}{0}", ex.StackTrace, vbCrLf)
            Else
                sb.AppendFormat("Stack trace: {1}{0}", patcher.GetPatchedString(ex.StackTrace), vbCrLf)
            End If
            ex = ex.InnerException
        Loop While ex IsNot Nothing

        sb.AppendFormat("{0}{0}{0}", vbCrLf)

        ErrorMessage(sb.ToString())
    End Sub

End Class
