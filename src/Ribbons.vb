Imports Mindjet.MindManager.Interop

''' <summary>
''' Finds the host's ribbon tab or group by its urn and adds it only when it is not there yet, so
''' that every ribbon class of the add-in builds on the same tab.
''' </summary>
Module Ribbons

    Friend Function CreateRibbon(ByVal app As Application, ByVal caption As String, ByVal urn As String) As RibbonTab
        For Each tab As RibbonTab In app.Ribbon.Tabs
            If tab.Urn = urn Then Return tab
        Next
        Return app.Ribbon.Tabs.Add(caption, urn)
    End Function

    Friend Function CreateGroupTab(ByVal tab As RibbonTab, ByVal caption As String, ByVal urn As String) As RibbonGroup
        For Each group As RibbonGroup In tab.Groups
            If group.Urn = urn Then Return group
        Next
        Return tab.Groups.Add(caption, urn)
    End Function

End Module
