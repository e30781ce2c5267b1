''' <summary>
''' The add-in's and the host's identity, for the %appversion%, %appbuild%, %hostbase%,
''' %hostedition% and %hostversion% tokens of f_Format.
''' </summary>
Module Utilities

    Friend Function f_GetAppVersion() As String
        Return MFirstInstallOrUpdate.Version()
    End Function

    Friend Function f_GetAppBuild() As String
        Return My.Application.Info.Version.Build.ToString
    End Function

    Friend Function f_GetHostBase() As String
        Return Connect.applicationObject.Name
    End Function

    Friend Function f_GetTargetHostEdition() As String
        Return Connect.applicationObject.Edition
    End Function

    Friend Function f_GetRunningHostVersion() As String
        Return Connect.applicationObject.Version
    End Function

End Module
