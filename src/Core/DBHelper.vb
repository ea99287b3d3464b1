Imports System.Configuration
Imports Npgsql

Namespace Cylaza.Mediware.CAS.Core
    ''' <summary>Values go in as positional parameters: $1, $2, ...</summary>
    Friend NotInheritable Class DBHelper
        ''' <summary>
        ''' Run is the one path every query takes. It opens its own connection for a single call. It
        ''' adds each argument in order as an unnamed parameter, which Npgsql binds by position, so
        ''' oArgs(0) fills $1. A Nothing argument is sent as DBNull.Value, which is how ADO.NET
        ''' passes SQL NULL.
        ''' </summary>
        Private Shared Function Run(Of T)(ByVal sSql As String, ByVal oArgs() As Object, ByVal fnRun As Func(Of NpgsqlCommand, T)) As T
            ' The Using disposes the command and the connection as soon as fnRun returns, so fnRun
            ' must read every result it needs before returning.
            Using oCon As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("EMR").ConnectionString), oCmd As New NpgsqlCommand(sSql, oCon)
                For Each oArg As Object In oArgs
                    oCmd.Parameters.Add(New NpgsqlParameter With {.Value = If(oArg, DBNull.Value)})
                Next
                oCon.Open()
                Return fnRun(oCmd)
            End Using
        End Function

        Friend Shared Function GetDataTable(ByVal sSql As String, ByVal ParamArray oArgs() As Object) As DataTable
            Return Run(sSql, oArgs, Function(oCmd)
                                        Dim dt As New DataTable
                                        ' Load reads every row while the connection is still open;
                                        ' a query with no rows gives an empty table that still has
                                        ' its columns.
                                        dt.Load(oCmd.ExecuteReader())
                                        Return dt
                                    End Function)
        End Function

        Friend Shared Function ExecuteNonQuery(ByVal sSql As String, ByVal ParamArray oArgs() As Object) As Integer
            ' The value is the affected row count, which callers such as SetAsBeingSeen turn into
            ' text like "1".
            Return Run(sSql, oArgs, Function(oCmd) oCmd.ExecuteNonQuery())
        End Function

        ''' <summary>The first column of the first row: Nothing or DBNull when there is none.</summary>
        Friend Shared Function ExecuteScalar(ByVal sSql As String, ByVal ParamArray oArgs() As Object) As Object
            Return Run(sSql, oArgs, Function(oCmd) oCmd.ExecuteScalar())
        End Function
    End Class
End Namespace
