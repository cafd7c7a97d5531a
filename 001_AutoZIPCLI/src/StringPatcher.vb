' Applies an ordered list of find-and-replace patches to a string, each patch working on the
' output of the previous one. Each patch's IsRegEx flag decides whether it is a literal
' replacement or a regular expression. Errors uses it to rewrite stack traces before they are
' logged.
Imports System.Text.RegularExpressions

Public Class StringPatcher

    Protected mColl As New List(Of StringPatch)

    Private mLineOffset As Integer

    Public Sub New()
        mLineOffset = 0
    End Sub

    Public Sub New(ByVal Find As String, ByVal Replace As String)
        AddPatch(Find, Replace)
    End Sub

    Public Sub AddPatch(ByVal Find As String, ByVal Replace As String)
        mColl.Add(New StringPatch(Find, Replace))
    End Sub

    Public Sub AddPatch(ByVal Find As String, ByVal Replace As String, ByVal IsRegex As Boolean)
        mColl.Add(New StringPatch(Find, Replace, IsRegex))
    End Sub

    Default Public ReadOnly Property Item(ByVal index As Integer) As StringPatch
        Get
            Return mColl.Item(index)
        End Get
    End Property

    Public Property LineOffset(ByVal offset As Integer) As Integer
        Get
            Return mLineOffset
        End Get
        Set(ByVal Value As Integer)
            mLineOffset = Value
        End Set
    End Property

    Public Function GetPatchedString(ByVal stringToPatch As String) As String
        ' Order matters: with patches "a"->"b" then "b"->"c", the input "a" ends up as "c".
        For Each item As StringPatch In mColl
            If item.IsRegEx Then
                ' A new Regex is built from the pattern on each call, with default options, and
                ' the replacement text may use group references such as $1.
                Dim rx As New Regex(item.Find)
                stringToPatch = rx.Replace(stringToPatch, item.Replace)
                rx = Nothing
            Else
                stringToPatch = stringToPatch.Replace(item.Find, item.Replace)
            End If
        Next
        Return stringToPatch
    End Function

End Class

Public Class StringPatch
    Public ReadOnly Find As String
    Public ReadOnly Replace As String

    Public IsRegEx As Boolean

    Public Sub New(ByVal Find As String, ByVal Replace As String)
        Me.New(Find, Replace, False)
    End Sub

    Public Sub New(ByVal Find As String, ByVal Replace As String, ByVal IsRegEx As Boolean)
        Me.Find = Find
        Me.Replace = Replace
        Me.IsRegEx = IsRegEx
    End Sub
End Class
