''' <summary>
''' Adds a new report (see frmDocumentDialog).
''' </summary>
Public Class frmAddReport
    Inherits frmDocumentDialog

    Public Sub New()
        MyBase.New("Reports", True)
    End Sub
End Class
