''' <summary>
''' Names the document that replaces a work instruction (see frmDocumentDialog).
''' </summary>
Public Class frmSelectWorkInstruction
    Inherits frmDocumentDialog

    Public Sub New()
        MyBase.New("Work Instructions", False)
    End Sub
End Class
