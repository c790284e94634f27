Imports DotNetNuke.Framework.Providers

''' <summary>
''' The data calls of the links module. Instance() gives the provider that the "data" provider
''' configuration names: its default provider's name is the name of this module's provider class.
''' </summary>
Public MustInherit Class DataProvider

    Private Shared objProvider As DataProvider = CType(Activator.CreateInstance(Type.GetType(GetType(DataProvider).Namespace & "." & ProviderConfiguration.GetProviderConfiguration("data").DefaultProvider, True)), DataProvider)

    Public Shared Function Instance() As DataProvider
        Return objProvider
    End Function

    Public MustOverride Function AddCLink(ByVal ModuleID As Integer, ByVal CategoryId As Integer, ByVal CreatedByUser As String, ByVal Title As String, ByVal Url As String, ByVal ImageUrl As String, ByVal ViewOrder As Integer, ByVal Description As String) As Integer
    Public MustOverride Function GetCLinks(ByVal ModuleID As Integer) As IDataReader
    Public MustOverride Function GetCLink(ByVal ItemID As Integer, ByVal ModuleId As Integer) As IDataReader
    Public MustOverride Sub UpdateCLink(ByVal ItemID As Integer, ByVal CategoryId As Integer, ByVal CreatedByUser As String, ByVal Title As String, ByVal Url As String, ByVal ImageUrl As String, ByVal ViewOrder As Integer, ByVal Description As String)
    Public MustOverride Sub DeleteCLink(ByVal ItemID As Integer)

End Class
