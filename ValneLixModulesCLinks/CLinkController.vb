Imports DotNetNuke.Common.Utilities

''' <summary>
''' Reads the links of a module as CLinkInfo objects.
''' </summary>
Public Class CLinkController

    ' The module's links in stored order, each with its CategoryName and TrackClicks.
    Public Function GetCLinks(ByVal ModuleId As Integer) As ArrayList
        Return CBO.FillCollection(DataProvider.Instance().GetCLinks(ModuleId), GetType(CLinkInfo))
    End Function

End Class
