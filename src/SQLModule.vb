' Offers two helpers that each open a new SqlConnection from the iConnect setting. One reads the
' database server's current time, and the other runs a SQL statement built by the caller without
' reading any results. Both show errors to the user in a message box instead of throwing them.
Imports System.Data
Imports System.Data.SqlClient

Module SQLModule

    Public Function GETDATE_SERVER() As DateTime
        Try
            Dim sql As String
            sql = "SELECT GETDATE()"
            Using cn = New SqlConnection(My.Settings.iConnect)
                Dim cd As New SqlCommand
                cd.Connection = cn
                cd.CommandText = sql
                cn.Open()
                Dim serverTime = Convert.ToDateTime(cd.ExecuteScalar)
                cn.Close()
                Return serverTime

            End Using
        Catch ex As Exception
            ' Once the message box closes, the function ends without a Return, so the caller gets
            ' DateTime's default value.
            MsgBox(ex.Message)
        End Try
    End Function
    Public Function cmdSQLExecute(ByVal sql As String)
        Dim m_Connection As SqlConnection = New SqlConnection(My.Settings.iConnect)
        Try
            m_Connection.Open()
            Dim sqlCommand As SqlCommand = New SqlCommand()
            sqlCommand.Connection = m_Connection
            sqlCommand.CommandType = CommandType.Text
            sqlCommand.CommandText = sql
            sqlCommand.ExecuteNonQuery()
            m_Connection.Close()
            sqlCommand.Dispose()
        Catch ex As Exception
            ' The connection is created outside the Try, so this Close also runs when Open itself
            ' fails.
            m_Connection.Close()
            MsgBox(ex.Message)
        End Try
    End Function

End Module
