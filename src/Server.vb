' Opens SQL Server connections to the SQLEXPRESS instance on the local machine using Windows
' authentication. The parameterless getSQLConnection targets CurrentDBInUse, which starts as
' master. CanConnect opens such a connection and closes it at once to test reachability.
Imports System.Data.SqlClient

Public Class Server
    Public Const DEFAULT_DB As String = "master"
    Protected Friend CurrentDBInUse As String = Server.DEFAULT_DB

    Public Sub New()
        CurrentDBInUse = Server.DEFAULT_DB
    End Sub

    Public Function getSQLConnection() As SqlConnection
        getSQLConnection = getSQLConnection(CurrentDBInUse)
    End Function


    ''' <summary>
    ''' Returns an already opened connection that the caller must close. After logging, it returns
    ''' Nothing when creating or opening fails. The catalog name is inserted into the connection
    ''' string as given.
    ''' </summary>
    Public Overridable Function getSQLConnection(ByVal InitialCatalog As String) As SqlConnection
        Dim sqlConn As SqlConnection
        Dim SQL_SERVER_NAME As String = My.Computer.Name & "\sqlexpress"

        Try
            sqlConn = New SqlConnection("Data Source=" & SQL_SERVER_NAME & ";Initial Catalog=" & InitialCatalog & ";Integrated Security=True;User ID=;Password=")
            sqlConn.Open()

            Return sqlConn
        Catch ex As Exception
            Modules.basMain.MyLogFile.Log(New NetSetUp.Exceptions.ServerConnectionException("Error Connecting to MS SQL Server", ex))
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' True only when getSQLConnection returned an open connection. The Finally closes it either
    ''' way, so nothing stays open after the test.
    ''' </summary>
    Public Function CanConnect() As Boolean
        Dim sqlConn As SqlConnection = getSQLConnection()

        Try
            If Not IsNothing(sqlConn) Then
                Return True
            End If
        Catch ex As Exception
            Modules.basMain.MyLogFile.Log(New Exceptions.EException("Exception Under CanConnect (SQL Server)", ex))
        Finally
            If Not IsNothing(sqlConn) Then
                sqlConn.Close()
                sqlConn = Nothing
            End If
        End Try

        Return False
    End Function

    Protected Function getClass() As Server
        Return Me
    End Function

End Class
