Imports MySqlConnector

Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' Opens the application's database connection (connection string "HIS" of Web.config, its
    ''' port from HIS_DB_PORT when that is set) and
    ''' runs SQL with its values as parameters: @p0, @p1, ... stand for the values in their order.
    ''' </summary>
    Public NotInheritable Class DataHelper

        Private Sub New()
        End Sub

        Public Shared Function OpenConnection() As MySqlConnection
            Dim builder As New MySqlConnectionStringBuilder(ConfigurationManager.ConnectionStrings("HIS").ConnectionString)
            ' The start script runs the database on a port of its choice and names it here.
            Dim sPort As String = Environment.GetEnvironmentVariable("HIS_DB_PORT")
            If Not String.IsNullOrEmpty(sPort) Then builder.Port = CUInt(sPort)
            Dim con As New MySqlConnection(builder.ConnectionString)
            con.Open()
            Return con
        End Function

        Private Shared Function NewCommand(ByVal con As MySqlConnection, ByVal sSql As String, ByVal values() As Object) As MySqlCommand
            Dim cmd As New MySqlCommand(sSql, con)
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, If(values(i), DBNull.Value))
            Next
            Return cmd
        End Function

        ''' <summary>The rows that the query returns.</summary>
        Public Shared Function GetTable(ByVal sSql As String, ByVal ParamArray values() As Object) As DataTable
            Dim dt As New DataTable()
            Using con As MySqlConnection = OpenConnection()
                ' Fill, not DataTable.Load: Load takes the key columns of the tables read as the
                ' table's key and so merges the rows of a join that share such a column.
                Using adapter As New MySqlDataAdapter(NewCommand(con, sSql, values))
                    adapter.Fill(dt)
                End Using
            End Using
            Return dt
        End Function

        ''' <summary>The first column of the first row, or Nothing when there is no row.</summary>
        Public Shared Function GetScalar(ByVal sSql As String, ByVal ParamArray values() As Object) As Object
            Using con As MySqlConnection = OpenConnection()
                Return NewCommand(con, sSql, values).ExecuteScalar()
            End Using
        End Function

        ''' <summary>Runs an INSERT, UPDATE or DELETE; the number of rows it touched.</summary>
        Public Shared Function Execute(ByVal sSql As String, ByVal ParamArray values() As Object) As Integer
            Using con As MySqlConnection = OpenConnection()
                Return NewCommand(con, sSql, values).ExecuteNonQuery()
            End Using
        End Function

        ''' <summary>
        ''' A T filled from the first row of dt: each column fills the property that has its name
        ''' (a null leaves it as it is); the defaults of T when there is no row.
        ''' </summary>
        Public Shared Function FirstRowAs(Of T As New)(ByVal dt As DataTable) As T
            Dim dto As New T
            If dt.Rows.Count = 0 Then Return dto
            For Each col As DataColumn In dt.Columns
                Dim prop = GetType(T).GetProperty(col.ColumnName, Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.IgnoreCase)
                Dim value As Object = dt.Rows(0)(col)
                If prop Is Nothing OrElse IsDBNull(value) Then Continue For
                If prop.PropertyType.IsEnum Then
                    value = [Enum].ToObject(prop.PropertyType, value)
                ElseIf prop.PropertyType IsNot GetType(Object) Then
                    value = Convert.ChangeType(value, prop.PropertyType)
                End If
                prop.SetValue(dto, value)
            Next
            Return dto
        End Function

    End Class

End Namespace
