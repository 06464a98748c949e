' Wraps one SQL Server connection and reuses a single command for text queries. Between BeginTran
' and CommitTran or RollbackTran, that command runs inside the transaction. Callers open the
' connection before starting a transaction or calling Execute.
Imports System.Data.SqlClient

Public Class SQLServer

    Private _cn As SqlConnection
    Private _cm As SqlCommand
    Private _da As SqlDataAdapter
    Private _tr As SqlTransaction
    ''' <summary>
    ''' Set by BeginTran and cleared on commit or rollback. Execute and GetDataTable read it to
    ''' decide whether to attach _tr to the shared command.
    ''' </summary>
    Private _transaccionCreada As Boolean = False

    Public Sub New(ByVal cadenaConexion As String)
        _cn = New SqlConnection
        _cn.ConnectionString = cadenaConexion
        _cm = New SqlCommand()
        _da = New SqlDataAdapter()
        _cm.Connection = _cn
    End Sub

    Public Sub OpenConection()
        _cn.Open()
    End Sub

    Public Sub CloseConection()
        _cn.Close()
    End Sub

    Public Sub BeginTran()
        ' BeginTransaction needs the connection already opened through OpenConection.
        _tr = _cn.BeginTransaction()
        _transaccionCreada = True
    End Sub

    Public Sub CommitTran()
        _tr.Commit()
        _transaccionCreada = False
    End Sub

    Public Sub RollbackTran()
        _tr.Rollback()
        _transaccionCreada = False
    End Sub

    Public Sub Execute(ByVal query As String)
        If _transaccionCreada Then
            _cm.Transaction = _tr
        End If
        _cm.CommandType = CommandType.Text
        _cm.CommandText = query
        _cm.ExecuteNonQuery
    End Sub

    Public Function GetDataTable(ByVal query As String) As DataTable
        Dim dt As New DataTable

        If _transaccionCreada Then
            _cm.Transaction = _tr
        End If

        _cm.CommandType = CommandType.Text
        _cm.CommandText = query
        _da.SelectCommand = _cm
        ' Fill opens and closes a closed connection by itself, so reads can run without
        ' OpenConection.
        _da.Fill(dt)

        Return dt
    End Function
End Class
