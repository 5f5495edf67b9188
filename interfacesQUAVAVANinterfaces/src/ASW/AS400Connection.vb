' Runs SQL text against a DB2 for i database through the iSeries provider, opening a new
' connection from the stored connection string on every call and closing it before returning. Both
' public methods assign the shared connection field before calling inicializarCommand, which binds
' the new command to whatever that field holds at that moment.
Imports System.Data
Imports System.Data.Odbc
Imports IBM.Data.DB2.iSeries


Namespace ASW

Public Class AS400Connection

    Private conString As String = Nothing

    ''' <summary>
    ''' Replaced at the start of each public call, so it refers to the most recent call's
    ''' connection.
    ''' </summary>
    Private connection As iDB2Connection

    Public Sub New(ByVal pCon As String)
        conString = pCon
    End Sub

    Public Function f_int_executeNonQuery(ByVal p_str_comando As String) As Integer
        Dim retorno As Integer = -1
        Try
            connection = New iDB2Connection()
            connection.ConnectionString = conString
            connection.Open()
            Dim command As iDB2Command = inicializarCommand(p_str_comando)

            retorno = command.ExecuteNonQuery()
        Catch ex As Exception
            ' Any failure reaches callers as a plain Exception whose message joins this class
            ' name, the failing method name and the original message.
            Throw New Exception(Me.GetType().ToString() & " " & ex.TargetSite.Name & " " & ex.Message)
        Finally
            If connection IsNot Nothing Then
                connection.Close()
            End If
        End Try
        Return retorno
    End Function

    Private Function inicializarCommand(ByVal pCadena As String) As iDB2Command
        Dim com As iDB2Command = Nothing
        com = New iDB2Command(pCadena)
        com.Connection = connection
        Return com
    End Function

    Public Function f_dtt_select(ByVal Pselect As String) As DataTable
        Dim dta As DataTable = New DataTable()
        Try

            connection = New iDB2Connection()
            connection.ConnectionString = conString
            connection.Open()
            Dim command As iDB2Command = inicializarCommand(Pselect)

            ' Load reads every row before the Finally block closes the connection, so the returned
            ' table stays usable afterwards.
            dta.Load(command.ExecuteReader())


        Catch ex As Exception
            Throw New Exception(Me.GetType().ToString() & " " & ex.TargetSite.Name & " " & ex.Message)
        Finally
            If connection IsNot Nothing Then
                connection.Close()
            End If
        End Try
        Return dta

    End Function

End Class

End Namespace
