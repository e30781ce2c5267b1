''' <summary>
''' Progress window of CreateDesktop: Label2 names the step and ProgressBar1 counts the 11 steps
''' before the dashboard is linked, then one per topic of the shipped dashboard template (10).
''' </summary>
Public Class frmStatus
End Class
