''' <summary>
''' The last page of the setup interview. Borderless with no control box, like the other pages.
''' </summary>
Public Class frmComplete

End Class
