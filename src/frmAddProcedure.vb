''' <summary>
''' Adds a new procedure (see frmDocumentDialog).
''' </summary>
Public Class frmAddProcedure
    Inherits frmDocumentDialog

    Public Sub New()
        MyBase.New("Procedures", True)
    End Sub
End Class
