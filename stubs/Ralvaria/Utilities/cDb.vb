' Stand-in for the maker's utilities library (Ralvaria.Utilities): one SQLite database over Mono.Data.Sqlite.
Imports System.Data.Common
Imports Mono.Data.Sqlite

Namespace Ralvaria.Utilities

    ''' <summary>
    ''' A connection is opened for each call, so the sync thread and the UI thread can use the same
    ''' cDb at once. On an error sErr is set and Nothing (tables, rows) or -1 (scalars) comes back.
    ''' </summary>
    Public Class cDb
        Private ReadOnly m_sConn As String
        Private ReadOnly m_eType As DB_TYPES

        Public Sub New(sFile As String, Optional eType As DB_TYPES = DB_TYPES.SQLite)
            m_sConn = "Data Source=" & sFile & ";Version=3"
            m_eType = eType
        End Sub

        Public Shared ReadOnly Property UtcNowForDBInsert As String
            Get
                Return DateTime.UtcNow.ToString("yyyy-MM-dd HH:mm:ss")
            End Get
        End Property

        Public Function GetDBType() As DB_TYPES
            Return m_eType
        End Function

        Public Function OpenConnection() As SqliteConnection
            If m_eType <> DB_TYPES.SQLite Then
                Throw New NotSupportedException("SQL Server is not available on this machine; only SQLite databases can be opened.")
            End If
            Dim conn As New SqliteConnection(m_sConn)
            conn.Open()
            Using cmd As New SqliteCommand("PRAGMA busy_timeout=10000", conn)
                cmd.ExecuteNonQuery()
            End Using
            Return conn
        End Function

        Private Function Run(Of T)(sSQL As String, parameters As List(Of DbParameter), work As Func(Of SqliteCommand, T), failValue As T, ByRef sErr As String) As T
            Try
                Using conn = OpenConnection(), cmd As New SqliteCommand(sSQL, conn)
                    If parameters IsNot Nothing Then
                        For Each p In parameters
                            cmd.Parameters.Add(p)
                        Next
                    End If
                    Return work(cmd)
                End Using
            Catch ex As Exception
                sErr = ex.Message
                Return failValue
            End Try
        End Function

        Public Function NewDbParameter(sName As String, eType As DbType, oValue As Object) As DbParameter
            Return New SqliteParameter(sName, eType) With {.Value = If(oValue, DBNull.Value)}
        End Function

        Public Function ExecuteNonQuery(sSQL As String, Optional sContext As String = "", Optional conn As Object = Nothing, Optional trans As Object = Nothing, Optional ByRef sErr As String = "", Optional parameters As List(Of DbParameter) = Nothing) As Integer
            Return Run(sSQL, parameters, Function(cmd) cmd.ExecuteNonQuery(), -1, sErr)
        End Function

        Public Function ExecuteScalarQuery(sSQL As String, Optional sContext As String = "", Optional conn As Object = Nothing, Optional trans As Object = Nothing, Optional ByRef sErr As String = "") As Object
            Return ExecuteScalarQuery(sSQL, Nothing, sContext, conn, trans, sErr)
        End Function

        Public Function ExecuteScalarQuery(sSQL As String, parameters As List(Of DbParameter), sContext As String, conn As Object, trans As Object, ByRef sErr As String) As Object
            Return Run(Of Object)(sSQL, parameters, Function(cmd) cmd.ExecuteScalar(), -1, sErr)
        End Function

        Public Function GetDataTableBySQL(sSQL As String, Optional conn As Object = Nothing, Optional trans As Object = Nothing, Optional ByRef sErr As String = "", Optional parameters As List(Of DbParameter) = Nothing) As DataTable
            Return Run(sSQL, parameters, Function(cmd)
                                             Dim dt As New DataTable
                                             Using da As New SqliteDataAdapter(cmd)
                                                 da.Fill(dt)
                                             End Using
                                             Return dt
                                         End Function, Nothing, sErr)
        End Function

        Public Function GetDataRowsBySQL(sSQL As String) As DataRowCollection
            Dim dt = GetDataTableBySQL(sSQL)
            Return If(dt Is Nothing, Nothing, dt.Rows)
        End Function
    End Class
End Namespace
