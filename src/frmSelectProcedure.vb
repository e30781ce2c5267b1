''' <summary>
''' Names the document that replaces a procedure (see frmDocumentDialog).
''' </summary>
Public Class frmSelectProcedure
    Inherits frmDocumentDialog

    Public Sub New()
        MyBase.New("Procedures", False)
    End Sub
End Class
