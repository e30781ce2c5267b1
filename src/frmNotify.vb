''' <summary>
''' The notice CreateDesktop shows once the desktop is made; OK closes it.
''' </summary>
Public Class frmNotify
End Class
