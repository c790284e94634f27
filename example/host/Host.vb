' A small console host for the example site: renders one request of its Default.aspx through
' ASP.NET's ApplicationHost and SimpleWorkerRequest, and prints the HTML.
Imports System.Web.Hosting

Public Class Host
    Inherits MarshalByRefObject

    Public Function Render(query As String) As String
        Dim output As New IO.StringWriter
        Web.HttpRuntime.ProcessRequest(New SimpleWorkerRequest("Default.aspx", query, output))
        Return output.ToString()
    End Function

    Shared Sub Main(args() As String)
        Dim site As String = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, ".."))
        ' Mono's ASP.NET compiles the VB markup with vbnc, which stubs/ provides.
        Environment.SetEnvironmentVariable("PATH", IO.Path.Combine(site, "..", "stubs") & ":" & Environment.GetEnvironmentVariable("PATH"))
        Dim app As Host = CType(ApplicationHost.CreateApplicationHost(GetType(Host), "/", site), Host)
        Console.Write(app.Render(If(args.Length > 0, args(0), "")))
    End Sub
End Class
