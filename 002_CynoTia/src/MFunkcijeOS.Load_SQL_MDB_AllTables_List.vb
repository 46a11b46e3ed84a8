' Lists the names of the user tables in an Access database file at sPath. It opens an OLE DB
' connection, reads the provider's table schema, keeps the names of plain tables, and always
' closes the connection before returning.
Imports System.Collections.Generic
Imports Microsoft.Office.Interop
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports System.Reflection
Imports System.Data.Odbc

Imports System.Drawing.Printing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Bitmap
Imports System.Drawing.Imaging
Imports BarcodeX

Imports ZedGraph
Imports System.Security.Cryptography


Imports System.Security.Permissions
Imports System.Runtime.InteropServices
Imports System.Data.SqlClient
Imports Microsoft.SqlServer.Management.Smo


Partial Module MFunkcijeOS

    Private Function Load_SQL_MDB_AllTables_List(ByVal sPath As String) As List(Of String)
        Dim StevecRazlik As Integer
        Dim cn As OleDbConnection = Nothing
        Dim edtCell() As String
        Dim DataTable As DataTable
        Dim TableName As String
        Dim DataRow As DataRow
        Dim SeznamTabel As List(Of String) = Nothing

        Try
            StevecRazlik = 0
            cn = New OleDb.OleDbConnection
            cn.ConnectionString = "Provider =Microsoft.Jet.OLEDB.4.0; Data Source =" & sPath & "; Persist Security Info =False;"
            cn.ConnectionString = "Provider =Microsoft.ACE.OLEDB.12.0; Data Source =" & sPath & "; Persist Security Info =False;" ' 14.06.2017
            ' If Open throws, the empty Catch swallows it and SeznamTabel stays Nothing, so
            ' callers get Nothing instead of an exception.
            cn.Open()

            If cn.State = ConnectionState.Open Then
                edtCell = New String(3) {}
                ' With no restrictions, the schema holds one row for every table-like object,
                ' views and system tables included.
                DataTable = cn.GetOleDbSchemaTable(System.Data.OleDb.OleDbSchemaGuid.Tables, Nothing)
                SeznamTabel = New List(Of String)
                For Each DataRow In DataTable.Rows
                    TableName = DataRow("TABLE_NAME").ToString()
                    ' Only an exact TABLE type is kept, which drops rows typed VIEW or SYSTEM
                    ' TABLE.
                    If DataRow("TABLE_TYPE").ToString() = "TABLE" Then
                        SeznamTabel.Add(TableName) ' 15.04.2019
                    End If
                Next
            End If
        Catch ex As System.Exception
        Finally
            If cn IsNot Nothing Then
                cn.Close()
            End If
            ' The result is set in Finally, so a failure partway through the loop still returns
            ' the names gathered so far.
            Load_SQL_MDB_AllTables_List = SeznamTabel
        End Try
    End Function

End Module
