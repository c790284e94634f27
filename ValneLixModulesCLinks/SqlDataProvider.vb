' Provides SQL Server data access for a links module by running stored procedures. The constructor
' reads the default provider of the "data" provider configuration once, and it fixes the
' connection string and two name prefixes. Each method then builds a procedure name as owner
' prefix, then object qualifier, then a fixed name. It passes its arguments to SqlHelper by
' position, so their order must match the procedure's parameter order.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data
Imports DotNetNuke
Imports DotNetNuke.Framework.Providers

Public Class SqlDataProvider
    Inherits DataProvider

#Region " Private Members "

    Private Const ProviderType As String = "data"

    ''' <summary>
    ''' Field initializers run before the constructor body, so the configuration is already loaded
    ''' when New reads it.
    ''' </summary>
    Private _providerConfiguration As ProviderConfiguration = ProviderConfiguration.GetProviderConfiguration(ProviderType)
    Private _connectionString As String
    Private _providerPath As String
    Private _objectQualifier As String
    Private _databaseOwner As String

#End Region

#Region " Constructors "

    Public Sub New()

        ' Read the configuration specific information for this provider
        Dim objProvider As Provider = CType(_providerConfiguration.Providers(_providerConfiguration.DefaultProvider), Provider)

        ' Read the attributes for this provider
        'Get Connection string from web.config
        If objProvider.Attributes("connectionStringName") <> "" AndAlso System.Configuration.ConfigurationSettings.AppSettings(objProvider.Attributes("connectionStringName")) <> "" Then
            _connectionString = System.Configuration.ConfigurationSettings.AppSettings(objProvider.Attributes("connectionStringName"))
        Else
            _connectionString = objProvider.Attributes("connectionString")
        End If

        _providerPath = objProvider.Attributes("providerPath")

        _objectQualifier = objProvider.Attributes("objectQualifier")
        ' A separator is appended only when missing, so "dnn" and "dnn_" both give "dnn_". An
        ' empty qualifier stays empty and leaves names unprefixed.
        If _objectQualifier <> "" AndAlso _objectQualifier.EndsWith("_") = False Then
            _objectQualifier += "_"
        End If

        _databaseOwner = objProvider.Attributes("databaseOwner")
        ' With owner "dbo" and qualifier "dnn_", AddCLink calls "dbo.dnn_AddCLink".
        If _databaseOwner <> "" AndAlso _databaseOwner.EndsWith(".") = False Then
            _databaseOwner += "."
        End If

    End Sub

#End Region

#Region " Properties "

    Public ReadOnly Property ConnectionString() As String
        Get
            Return _connectionString
        End Get
    End Property

    Public ReadOnly Property ProviderPath() As String
        Get
            Return _providerPath
        End Get
    End Property

    Public ReadOnly Property ObjectQualifier() As String
        Get
            Return _objectQualifier
        End Get
    End Property

    Public ReadOnly Property DatabaseOwner() As String
        Get
            Return _databaseOwner
        End Get
    End Property

#End Region

#Region " Methods "

    Public Overrides Function AddCLink(ByVal ModuleID As Integer, ByVal CategoryId As Integer, ByVal CreatedByUser As String, ByVal Title As String, ByVal Url As String, ByVal ImageUrl As String, ByVal ViewOrder As Integer, ByVal Description As String) As Integer
        ' ExecuteScalar yields the first column of the first row the procedure returns, and CType
        ' converts it to Integer.
        Return CType(SqlHelper.ExecuteScalar(ConnectionString, DatabaseOwner & ObjectQualifier & "AddCLink", ModuleID, CategoryId, CreatedByUser, Title, Url, ImageUrl, ViewOrder, Description), Integer)
    End Function

    Public Overrides Function GetCLinks(ByVal ModuleID As Integer) As IDataReader
        ' The reader is returned open, so the caller must read and close it.
        Return SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner & ObjectQualifier & "GetCLinks", ModuleID)
    End Function

    Public Overrides Sub DeleteCLink(ByVal ItemID As Integer)
        SqlHelper.ExecuteNonQuery(ConnectionString, DatabaseOwner & ObjectQualifier & "DeleteCLink", ItemID)
    End Sub

    Public Overrides Function GetCLink(ByVal ItemID As Integer, ByVal ModuleId As Integer) As IDataReader
        ' Both the item and the module id go to the procedure, in this order.
        Return SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner & ObjectQualifier & "GetCLink", ItemID, ModuleId)
    End Function

    ''' <summary>
    ''' No module id is passed here, so the procedure identifies the row by ItemID alone.
    ''' </summary>
    Public Overrides Sub UpdateCLink(ByVal ItemID As Integer, ByVal CategoryId As Integer, ByVal CreatedByUser As String, ByVal Title As String, ByVal Url As String, ByVal ImageUrl As String, ByVal ViewOrder As Integer, ByVal Description As String)
        SqlHelper.ExecuteNonQuery(ConnectionString, DatabaseOwner & ObjectQualifier & "UpdateCLink", ItemID, CategoryId, CreatedByUser, Title, Url, ImageUrl, ViewOrder, Description)
    End Sub

#End Region

End Class
