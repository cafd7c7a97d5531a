''' <summary>
''' Parses the process arguments once, at construction, into a dictionary from switch to value, and
''' answers all later lookups from it. An argument that starts with "/" or "-" is a switch. If the
''' next argument is not a switch, it is taken as that switch's value; otherwise the value is
''' Nothing. For example, "-s C:\data --deleteSources" stores "-s" as "C:\data" and
''' "--deleteSources" with no value. Other arguments that are not taken as values are ignored. In
''' case-insensitive mode, names are lowercased both when stored and when looked up.
''' </summary>
Public Class CommandLineParser

    Private _list As Specialized.StringDictionary = New Specialized.StringDictionary
    Private _caseInsensitiveMode As Boolean = False

    Public Sub New(Optional ByVal CaseInsensitiveMode As Boolean = False)
        Try
            _caseInsensitiveMode = CaseInsensitiveMode

            Dim switch As String
            Dim value As String

            Dim Params() As String = System.Environment.GetCommandLineArgs()
            Dim Count As Integer = Params.GetLength(0) - 1

            For i As Integer = 0 To Count
                Dim parameter As String = Params(i)

                ' New style is "/switch" Or "-switch" Or "--switch", read then till first following whitespace
                If IsSwitch(parameter) Then
                    switch = parameter

                    ' A following argument that begins with "/" or "-" is read as the next switch,
                    ' so such text can never be a value.
                    If i = Count OrElse (i < Count AndAlso IsSwitch(System.Environment.GetCommandLineArgs(i + 1))) Then
                        value = Nothing
                    Else
                        ' Advancing the loop counter here makes the next pass skip the value just
                        ' consumed.
                        i += 1
                        value = Params(i)
                    End If

                    If _caseInsensitiveMode Then
                        ' Adding the same switch twice throws; the exception is reported and
                        ' parsing stops, so later arguments are not stored.
                        _list.Add(switch.ToLower, value)
                    Else
                        _list.Add(switch, value)
                    End If
                End If

            Next

            Params = Nothing
        Catch ex As Exception
            ErrorMessage(ex)
        End Try
    End Sub

    Public Function IsSwitchPresent(ByVal SwitchName As String) As Boolean
        If _caseInsensitiveMode Then
            SwitchName = SwitchName.ToLower
        End If
        Return _list.ContainsKey(SwitchName)
    End Function


    ''' <summary>
    ''' True when any one of the aliases, such as "-s" or "--src", was given.
    ''' </summary>
    Public Function IsSwitchPresent(ByVal ParamArray SwitchNames() As String) As Boolean
        For Each s In SwitchNames
            If IsSwitchPresent(s) Then
                Return True
            End If
        Next
        Return False
    End Function

    Private Shared Function IsSwitch(ByRef Element As String) As Boolean
        Return Element.StartsWith("/") OrElse Element.StartsWith("-") OrElse Element.StartsWith("--")
    End Function

    ''' <summary>
    ''' Returns the value of the first alias present, or an empty string. A switch stored without a
    ''' value also yields "", because Nothing compares equal to "" in the overload below.
    ''' </summary>
    Public Function GetSwitchValue(ByVal ParamArray SwitchNames() As String) As String
        For Each s In SwitchNames
            If IsSwitchPresent(s) Then
                Return GetSwitchValue(s, "", False)
            End If
        Next
        Return ""
    End Function


    ''' <summary>
    ''' SwitchName is ByRef, so in case-insensitive mode the caller's variable is lowercased too. A
    ''' present switch whose value is empty or Nothing returns DefaultValue unless AllowEmptyValue
    ''' is set. After a reported exception the function returns Nothing.
    ''' </summary>
    Public Function GetSwitchValue(ByRef SwitchName As String, Optional ByRef DefaultValue As String = "", _
        Optional ByVal AllowEmptyValue As Boolean = False) As String
        Try
            If _caseInsensitiveMode Then
                SwitchName = SwitchName.ToLower
            End If

            If IsSwitchPresent(SwitchName) Then
                If _list(SwitchName) <> "" OrElse AllowEmptyValue Then
                    Return _list(SwitchName)
                Else
                    Return DefaultValue
                End If
            Else
                Return DefaultValue
            End If
        Catch ex As Exception
            ErrorMessage(ex)
        End Try
    End Function

End Class
