' Stand-in for IBM.Data.DB2.iSeries, the AS400 driver (not served). Only the members that
' AS400Connection calls, passed to System.Data.Odbc: the connection string is an ODBC one
' (here the ERP tables kept in PostgreSQL, driver {PostgreSQL Unicode}).

Namespace IBM.Data.DB2.iSeries

    Public Class iDB2Connection
        Friend ReadOnly odbc As New OdbcConnection()

        Public Property ConnectionString As String
            Get
                Return odbc.ConnectionString
            End Get
            Set(value As String)
                odbc.ConnectionString = value
            End Set
        End Property

        Public Sub Open()
            odbc.Open()
        End Sub

        Public Sub Close()
            odbc.Close()
        End Sub
    End Class

    Public Class iDB2Command
        Private ReadOnly cmd As OdbcCommand

        Public Sub New(commandText As String)
            cmd = New OdbcCommand(commandText)
        End Sub

        Public WriteOnly Property Connection As iDB2Connection
            Set(value As iDB2Connection)
                cmd.Connection = value.odbc
            End Set
        End Property

        Public Function ExecuteNonQuery() As Integer
            Return cmd.ExecuteNonQuery()
        End Function

        Public Function ExecuteReader() As IDataReader
            Return cmd.ExecuteReader()
        End Function
    End Class

End Namespace
