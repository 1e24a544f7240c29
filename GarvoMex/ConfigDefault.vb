''' <summary>
''' One entry of the config file: a setting with its default value, or, when IsComment is True, a
''' comment that heads a section (ConfigName holds its text).
''' </summary>
Public Class ConfigDefault
    Public Property ConfigName As String
    Public Property DefaultValue As String
    Public Property IsComment As Boolean

    Public Sub New(ByVal name As String, ByVal defaultValue As String, ByVal isComment As Boolean)
        ConfigName = name
        Me.DefaultValue = defaultValue
        Me.IsComment = isComment
    End Sub
End Class

Public Class ConfigDefaultList
    Inherits List(Of ConfigDefault)
End Class
