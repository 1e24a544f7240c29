''' <summary>
''' Declares the class with no members, fields or behavior of its own here.
''' </summary>
Public Class frmWelcome

End Class
