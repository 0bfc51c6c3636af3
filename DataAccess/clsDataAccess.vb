Imports System.Configuration
Imports System.Data.SqlClient

''' <summary>
''' The data layer: runs SQL text and stored procedures on SQL Server. The connection string is the
''' host's appSettings value "ConnectionString".
''' </summary>
Public Class clsDataAccess

    Private Function OpenConnection() As SqlConnection
        Dim objConnection As New SqlConnection(ConfigurationSettings.AppSettings("ConnectionString"))
        objConnection.Open()
        Return objConnection
    End Function

    'runs the command and hands back its reader; closing the reader closes the connection
    Private Function ReturnDR(ByVal objCommand As SqlCommand) As SqlDataReader
        objCommand.Connection = OpenConnection()
        Try
            Return objCommand.ExecuteReader(CommandBehavior.CloseConnection)
        Catch
            objCommand.Connection.Close()
            Throw
        End Try
    End Function

    Private Function ReturnDS(ByVal objCommand As SqlCommand) As DataSet
        Dim dsResult As New DataSet
        Using objConnection As SqlConnection = OpenConnection()
            objCommand.Connection = objConnection
            Dim objAdapter As New SqlDataAdapter(objCommand)
            objAdapter.Fill(dsResult)
        End Using
        Return dsResult
    End Function

    Private Function ProcedureCommand(ByVal sProcedure As String, ByVal arrParameters() As SqlParameter) As SqlCommand
        Dim objCommand As New SqlCommand(sProcedure)
        objCommand.CommandType = CommandType.StoredProcedure
        objCommand.Parameters.AddRange(arrParameters)
        Return objCommand
    End Function

    Public Sub RunSQL(ByVal sSQL As String)
        Using objConnection As SqlConnection = OpenConnection()
            Dim objCommand As New SqlCommand(sSQL, objConnection)
            objCommand.ExecuteNonQuery()
        End Using
    End Sub

    Public Function RunSQLReturnDR(ByVal sSQL As String) As SqlDataReader
        Return ReturnDR(New SqlCommand(sSQL))
    End Function

    Public Function RunSQLReturnDS(ByVal sSQL As String) As DataSet
        Return ReturnDS(New SqlCommand(sSQL))
    End Function

    'the value of the SELECT COUNT(0) ... it is given
    Public Function RunSQLReturnRecordCount(ByVal sSQL As String) As Integer
        Using objConnection As SqlConnection = OpenConnection()
            Dim objCommand As New SqlCommand(sSQL, objConnection)
            Return CInt(objCommand.ExecuteScalar())
        End Using
    End Function

    Public Function RunSPReturnDR(ByVal sProcedure As String, ByVal ParamArray arrParameters() As SqlParameter) As SqlDataReader
        Return ReturnDR(ProcedureCommand(sProcedure, arrParameters))
    End Function

    Public Function RunSPReturnDataSet(ByVal sProcedure As String, ByVal ParamArray arrParameters() As SqlParameter) As DataSet
        Return ReturnDS(ProcedureCommand(sProcedure, arrParameters))
    End Function

End Class
