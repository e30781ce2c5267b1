''' <summary>
''' Adds a new work instruction (see frmDocumentDialog).
''' </summary>
Public Class frmAddWorkInstruction
    Inherits frmDocumentDialog

    Public Sub New()
        MyBase.New("Work Instructions", True)
    End Sub
End Class
