' Stand-in for System.Data.OracleClient, which cannot be had here: the members LD0904 calls,
' each handed on to PostgreSQL through Npgsql (which takes the same :name parameters).
Imports System.Data
Imports Npgsql

Namespace Global.System.Data.OracleClient

    Public NotInheritable Class OracleConnection
        Friend ReadOnly mcnn As NpgsqlConnection

        Public Sub New()
            mcnn = New NpgsqlConnection()
        End Sub

        Public Sub New(ByVal connectionString As String)
            mcnn = New NpgsqlConnection(connectionString)
        End Sub

        Public ReadOnly Property State As ConnectionState
            Get
                Return mcnn.State
            End Get
        End Property

        Public Sub Open()
            mcnn.Open()
        End Sub

        Public Sub Close()
            mcnn.Close()
        End Sub

        Public Function BeginTransaction() As OracleTransaction
            Return New OracleTransaction(mcnn.BeginTransaction())
        End Function
    End Class

    Public NotInheritable Class OracleTransaction
        Private ReadOnly mtrn As NpgsqlTransaction

        Friend Sub New(ByVal trn As NpgsqlTransaction)
            mtrn = trn
        End Sub

        Public Sub Commit()
            mtrn.Commit()
        End Sub

        Public Sub Rollback()
            mtrn.Rollback()
        End Sub
    End Class

    Public NotInheritable Class OracleParameterCollection
        Private ReadOnly mcmd As NpgsqlCommand

        Friend Sub New(ByVal cmd As NpgsqlCommand)
            mcmd = cmd
        End Sub

        ''' <summary>
        ''' Returns nothing here, unlike the library's AddWithValue, which returns the new
        ''' OracleParameter. The name reaches Npgsql without its leading colon.
        ''' </summary>
        Public Sub AddWithValue(ByVal parameterName As String, ByVal value As Object)
            mcmd.Parameters.AddWithValue(parameterName.TrimStart(":"c), value)
        End Sub
    End Class

    Public NotInheritable Class OracleCommand
        Friend ReadOnly mcmd As NpgsqlCommand
        Public ReadOnly Parameters As OracleParameterCollection

        Public Sub New(ByVal commandText As String, ByVal connection As OracleConnection)
            mcmd = New NpgsqlCommand(commandText, connection.mcnn)
            Parameters = New OracleParameterCollection(mcmd)
        End Sub

        Public Property CommandText As String
            Get
                Return mcmd.CommandText
            End Get
            Set(ByVal value As String)
                mcmd.CommandText = value
            End Set
        End Property

        Public Function ExecuteScalar() As Object
            Return mcmd.ExecuteScalar()
        End Function

        Public Function ExecuteNonQuery() As Integer
            Return mcmd.ExecuteNonQuery()
        End Function
    End Class

    Public NotInheritable Class OracleDataAdapter
        Private ReadOnly mcmd As OracleCommand

        Public Sub New(ByVal selectCommand As OracleCommand)
            mcmd = selectCommand
        End Sub

        Public Function Fill(ByVal dataTable As DataTable) As Integer
            Using adp As New NpgsqlDataAdapter(mcmd.mcmd)
                Return adp.Fill(dataTable)
            End Using
        End Function
    End Class

End Namespace
