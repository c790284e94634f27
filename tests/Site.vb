Imports System.Configuration
Imports Npgsql

' Runs the example as its users run it, and stores what the tests need beside the module's links.
Module Site
    Private ReadOnly ModuleIds As New Random()
    Private ReadOnly Root As String = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../.."))

    ' The page that example/run prints for the query string.
    Function Render(query As String) As String
        Dim start As New ProcessStartInfo(IO.Path.Combine(Root, "example/run"), """" & query & """") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using host As Process = Process.Start(start)
            Dim html As String = host.StandardOutput.ReadToEnd()
            host.WaitForExit()
            Return html
        End Using
    End Function

    ' A module id of its own, with the categories 1001 News and 1002 Tools stored.
    Function NewModule() As Integer
        Execute("INSERT INTO CLinkCategories VALUES (@p0, @p1), (@p2, @p3) ON CONFLICT DO NOTHING", 1001, "News", 1002, "Tools")
        Return ModuleIds.Next(1000000, Integer.MaxValue)
    End Function

    Sub TrackClicks(ItemID As Integer)
        Execute("UPDATE CLinks SET TrackClicks = true WHERE ItemID = @p0", ItemID)
    End Sub

    Private Sub Execute(sql As String, ParamArray values() As Object)
        Using connection As New NpgsqlConnection(ConfigurationManager.AppSettings("SiteSqlServer")), command As New NpgsqlCommand(sql, connection)
            For i As Integer = 0 To values.Length - 1
                command.Parameters.AddWithValue("p" & i, values(i))
            Next
            connection.Open()
            command.ExecuteNonQuery()
        End Using
    End Sub
End Module
