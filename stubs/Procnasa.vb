' Stand-in for the host program's PROCNASA framework: its settings, connection and transaction holder,
' SQL helper, image and file helpers. The host's database is SQL Server; here PostgreSQL serves it through Npgsql.

Namespace LORVAVEX.PROCNASA.[GLOBAL]
    ''' <summary>Set by the host at start.</summary>
    Public Class CONFIG
        Public Shared SystemConnectionString As String
        Public Shared EstuderConnectionString As String
    End Class
End Namespace

Namespace LORVAVEX.PROCNASA.Clases
    ''' <summary>One connection and transaction for a whole install. Both stay Nothing while no connection string is set.</summary>
    Public Class CLS_CHKConnections
        Public Property Connection As NpgsqlConnection
        Public Property Transaction As NpgsqlTransaction

        Public Sub StartConnectionsAndTransactions()
            If String.IsNullOrWhiteSpace([GLOBAL].CONFIG.SystemConnectionString) Then Return
            Connection = New NpgsqlConnection([GLOBAL].CONFIG.SystemConnectionString)
            Connection.Open()
            Transaction = Connection.BeginTransaction()
        End Sub

        Public Sub CloseWithCommit()
            Transaction.Commit()
            Close()
        End Sub

        Public Sub CloseWithRollBack()
            If Transaction IsNot Nothing Then Transaction.Rollback()
            Close()
        End Sub

        Private Sub Close()
            Connection?.Close()
            Transaction = Nothing
            Connection = Nothing
        End Sub
    End Class
End Namespace

Namespace LORVAVEX.PROCNASA.DataAccess
    ''' <summary>Runs a statement inside CHKConnections' open transaction when there is one, else on its own connection.
    ''' Values bind in order to @p0, @p1 ...</summary>
    Public Class SqlHelper
        Public Shared CHKConnections As Clases.CLS_CHKConnections

        Public Shared Function ExecuteNonQuery(sql As String, connectionString As String, ParamArray values() As Object) As Integer
            Return Execute(sql, connectionString, values, Function(cmd) cmd.ExecuteNonQuery())
        End Function

        Public Shared Function ExecuteScalar(sql As String, connectionString As String, ParamArray values() As Object) As Object
            Return Execute(sql, connectionString, values, Function(cmd) cmd.ExecuteScalar())
        End Function

        Public Shared Function ExecuteDataTable(sql As String, connectionString As String, ParamArray values() As Object) As DataTable
            Dim table As New DataTable
            Execute(sql, connectionString, values, Function(cmd) New NpgsqlDataAdapter(cmd).Fill(table))
            Return table
        End Function

        Private Shared Function Execute(Of T)(sql As String, connectionString As String, values() As Object, run As Func(Of NpgsqlCommand, T)) As T
            If CHKConnections IsNot Nothing AndAlso CHKConnections.Transaction IsNot Nothing Then
                Using cmd As New NpgsqlCommand(sql, CHKConnections.Connection, CHKConnections.Transaction)
                    Return Bind(cmd, values, run)
                End Using
            End If
            Using cn As New NpgsqlConnection(connectionString)
                cn.Open()
                Using cmd As New NpgsqlCommand(sql, cn)
                    Return Bind(cmd, values, run)
                End Using
            End Using
        End Function

        Private Shared Function Bind(Of T)(cmd As NpgsqlCommand, values() As Object, run As Func(Of NpgsqlCommand, T)) As T
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("p" & i, If(values(i), DBNull.Value))
            Next
            Return run(cmd)
        End Function
    End Class
End Namespace

Namespace LORVAVEX.PROCNASA.BusinessLayer
    Public Class CLS_Image
        Public Shared Function ConvertImageToByteArray(image As Image, format As Imaging.ImageFormat) As Byte()
            Using stream As New IO.MemoryStream
                image.Save(stream, format)
                Return stream.ToArray()
            End Using
        End Function
    End Class

    Public Class CLS_FileAccess
        Public Shared Sub WriteFile(path As String, bytes() As Byte)
            IO.File.WriteAllBytes(path, bytes)
        End Sub
    End Class
End Namespace
