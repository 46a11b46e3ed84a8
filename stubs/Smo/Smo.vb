' Stand-in for SQL Server Management Objects (Microsoft.SqlServer.Management.Smo): the one call
' uvozOSfrm makes. SMO lists the SQL Servers it finds; here the only place a server can be is this
' machine, so the list holds the local server (the SQL Server stand-in on port 1433, or STANDIN_PORT
' as the stand-in itself takes it) when it takes connections.
Imports System.Net.Sockets

Namespace Global.Microsoft.SqlServer.Management.Smo

    Public NotInheritable Class SmoApplication

        ''' <summary>A table with a row (Name, Server, Instance, IsClustered, Version, IsLocal) per server that answers.</summary>
        Public Shared Function EnumAvailableSqlServers(ByVal localOnly As Boolean) As DataTable
            Dim dt As New DataTable("SqlServers")
            For Each s As String In {"Name", "Server", "Instance", "Version"}
                dt.Columns.Add(s, GetType(String))
            Next
            dt.Columns.Add("IsClustered", GetType(Boolean))
            dt.Columns.Add("IsLocal", GetType(Boolean))
            Dim sPort As String = If(Environment.GetEnvironmentVariable("STANDIN_PORT"), "1433")
            Using objPovezava As New TcpClient()
                Try
                    objPovezava.Connect("127.0.0.1", CInt(sPort))
                    dt.Rows.Add("127.0.0.1," & sPort, "127.0.0.1", "", "", False, True)
                Catch ex As SocketException
                End Try
            End Using
            Return dt
        End Function

    End Class

End Namespace
