' Stands in for the host, DotNetNuke, which no registry serves: only the types and members that the
' links module calls, each doing the plain thing that its callers expect.
Imports System.Collections.ObjectModel
Imports System.Configuration
Imports System.Reflection
Imports System.Web
Imports System.Web.Hosting
Imports System.Xml
Imports DotNetNuke.Security

Namespace DotNetNuke.Security
    Public Enum SecurityAccessLevel
        Edit = 1
    End Enum
End Namespace

Namespace DotNetNuke.Entities.Portals
    Public Class PortalSettings
        ''' <summary>
        ''' HomeDirectory is fixed at portal 0's folder in this stub, whereas DotNetNuke gives the
        ''' home directory of the current portal.
        ''' </summary>
        Public HomeDirectory As String = "/Portals/0/"
    End Class
End Namespace

Namespace DotNetNuke.Entities.Modules
    Public Class ModuleInfo
        Public ModuleID As Integer
        Public TabID As Integer
    End Class

    Public Class PortalModuleBase
        Inherits UI.UserControl
        Public ModuleConfiguration As New ModuleInfo
        Public Settings As New Hashtable
        Public PortalSettings As New Portals.PortalSettings
        Private _nextActionID As Integer

        Public ReadOnly Property ModuleId As Integer
            Get
                Return ModuleConfiguration.ModuleID
            End Get
        End Property

        Public ReadOnly Property TabId As Integer
            Get
                Return ModuleConfiguration.TabID
            End Get
        End Property

        ' The control's resource file, without ".resx", in App_LocalResources beside the control.
        Public ReadOnly Property LocalResourceFile As String
            Get
                Return TemplateSourceDirectory & "/App_LocalResources/" & IO.Path.GetFileName(AppRelativeVirtualPath)
            End Get
        End Property

        Public Function GetNextActionID() As Integer
            _nextActionID += 1
            Return _nextActionID
        End Function

        Public Function EditUrl(Optional KeyName As String = "", Optional KeyValue As String = "", Optional ControlKey As String = "Edit") As String
            Dim url As String = ResolveUrl("~/Default.aspx") & "?tabid=" & TabId & "&mid=" & ModuleId & "&ctl=" & ControlKey
            If KeyName <> "" Then url &= "&" & KeyName & "=" & KeyValue
            Return url
        End Function
    End Class

    Public Interface IActionable
        ReadOnly Property ModuleActions As Actions.ModuleActionCollection
    End Interface

    Public Interface IPortable
        Function ExportModule(ModuleID As Integer) As String
        Sub ImportModule(ModuleID As Integer, Content As String, Version As String, UserID As Integer)
    End Interface

    Public Interface ISearchable
        Function GetSearchItems(ModInfo As ModuleInfo) As Services.Search.SearchItemInfoCollection
    End Interface
End Namespace

Namespace DotNetNuke.Entities.Modules.Actions
    Public Class ModuleAction
        Public Title As String
        Public Url As String
        Public Secure As SecurityAccessLevel
    End Class

    Public Class ModuleActionCollection
        Inherits Collection(Of ModuleAction)

        Public Overloads Function Add(ID As Integer, Title As String, CmdName As String, CmdArg As String, Icon As String, Url As String, UseActionEvent As Boolean, Secure As SecurityAccessLevel, Visible As Boolean, NewWindow As Boolean) As ModuleAction
            ' This stub keeps only Title, Url and Secure and ignores the ID, command name and
            ' argument, icon, UseActionEvent, Visible and NewWindow arguments, which DotNetNuke
            ' stores on the action.
            Dim action As New ModuleAction With {.Title = Title, .Url = Url, .Secure = Secure}
            Add(action)
            Return action
        End Function
    End Class
End Namespace

Namespace DotNetNuke.Services.Localization
    Public Class Localization
        ' Reads the value of key from the .resx file of the given resource file root.
        Public Shared Function GetString(key As String, ResourceFileRoot As String) As String
            ' The stub reads only this one .resx file, anew on every call, whereas DotNetNuke
            ' caches its resources and also looks in culture-specific resource files.
            Dim resources As XElement = XElement.Load(HostingEnvironment.MapPath(ResourceFileRoot & ".resx"))
            Return (From data In resources.<data> Where data.@name = key Select data.<value>.Value).FirstOrDefault()
        End Function
    End Class
End Namespace

Namespace DotNetNuke.Services.Exceptions
    Public Module Exceptions
        ' Shows the error in place of the module's content.
        Public Sub ProcessModuleLoadException(ctrl As UI.Control, exc As Exception)
            ' This stub only shows the message, whereas DotNetNuke also logs the exception.
            ctrl.Controls.Add(New UI.LiteralControl("<p class=""error"">" & HttpUtility.HtmlEncode(exc.Message) & "</p>"))
        End Sub
    End Module
End Namespace

Namespace DotNetNuke.Services.Search
    Public Class SearchItemInfo
        Public Title As String
        Public Description As String
        Public ModuleId As Integer
        Public SearchKey As String
    End Class

    Public Class SearchItemInfoCollection
        Inherits Collection(Of SearchItemInfo)
    End Class
End Namespace

Namespace DotNetNuke.Common
    Public Class Globals
        ' A tracked link goes through LinkClick.aspx, which counts the click; any other is returned as it is.
        Public Shared Function LinkClick(Link As String, TabID As Integer, ModuleID As Integer, TrackClicks As Boolean) As String
            If Not TrackClicks Then Return Link
            Return "LinkClick.aspx?link=" & HttpUtility.UrlEncode(Link) & "&tabid=" & TabID & "&mid=" & ModuleID
        End Function
    End Class
End Namespace

Namespace DotNetNuke.Common.Utilities
    Public Class CBO
        ' One object of objType a row, each column set to the property of its name, case ignored.
        ' The reader is closed.
        Public Shared Function FillCollection(dr As IDataReader, objType As Type) As ArrayList
            Dim objects As New ArrayList
            Using dr
                While dr.Read()
                    Dim obj As Object = Activator.CreateInstance(objType)
                    For i As Integer = 0 To dr.FieldCount - 1
                        Dim prop As PropertyInfo = objType.GetProperty(dr.GetName(i), BindingFlags.IgnoreCase Or BindingFlags.Public Or BindingFlags.Instance)
                        If prop IsNot Nothing AndAlso Not dr.IsDBNull(i) Then prop.SetValue(obj, dr.GetValue(i), Nothing)
                    Next
                    objects.Add(obj)
                End While
            End Using
            Return objects
        End Function
    End Class
End Namespace

Namespace DotNetNuke.Framework.Providers
    Public Class Provider
        Public Attributes As New Specialized.NameValueCollection
    End Class

    ' Reads a <dotnetnuke> section of the config file: its defaultProvider and each providers/add
    ' element, by name, with all its attributes.
    Public Class ProviderConfiguration
        Implements IConfigurationSectionHandler
        Public DefaultProvider As String
        Public Providers As New Hashtable

        Private Shared ReadOnly Configurations As New Hashtable

        ' Read once a provider type, as .NET Framework keeps a section once read (Mono reads it anew).
        Public Shared Function GetProviderConfiguration(strProvider As String) As ProviderConfiguration
            SyncLock Configurations
                If Not Configurations.Contains(strProvider) Then Configurations(strProvider) = ConfigurationManager.GetSection("dotnetnuke/" & strProvider)
                Return CType(Configurations(strProvider), ProviderConfiguration)
            End SyncLock
        End Function

        Private Function Create(parent As Object, configContext As Object, section As XmlNode) As Object Implements IConfigurationSectionHandler.Create
            Dim config As New ProviderConfiguration With {.DefaultProvider = section.Attributes("defaultProvider").Value}
            For Each node As XmlNode In section.SelectNodes("providers/add")
                Dim objProvider As New Provider
                For Each attribute As XmlAttribute In node.Attributes
                    objProvider.Attributes.Add(attribute.Name, attribute.Value)
                Next
                config.Providers.Add(node.Attributes("name").Value, objProvider)
            Next
            Return config
        End Function
    End Class
End Namespace
