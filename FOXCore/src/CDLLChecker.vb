''' <summary>
''' Tells whether the optional client libraries can be loaded on this machine.
''' </summary>
Public Class CDLLChecker
    Private mblnMySQLChecked As Boolean
    Private mblnMySQLReady As Boolean

    ''' <summary>
    ''' True when the MySQL client assembly loads; checked once.
    ''' </summary>
    Public ReadOnly Property MySQLReady As Boolean
        Get
            If Not mblnMySQLChecked Then
                mblnMySQLChecked = True
                Try
                    mblnMySQLReady = (Type.GetType("MySql.Data.MySqlClient.MySqlConnection, MySql.Data", False) IsNot Nothing)
                Catch ex As Exception
                    mblnMySQLReady = False
                End Try
            End If
            Return mblnMySQLReady
        End Get
    End Property
End Class
