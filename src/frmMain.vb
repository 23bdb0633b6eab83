''' <summary>
''' Declares a window class that adds nothing to Form's own members.
''' </summary>
Public Class frmMain
    Inherits Form
End Class
