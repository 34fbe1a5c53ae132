Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data.SqlClient

''' <summary>
''' ASMX service with three web methods that insert, update or delete one person row in the Alumnos,
''' Maestros or Directivos table, chosen by the Tabla argument. Each call opens its own
''' SqlConnection, runs one parameterized statement and closes it, so no state is shared between
''' calls.
''' </summary>
<System.Web.Services.WebService(Namespace:="http://tempuri.org/")>
<System.Web.Services.WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)>
<ToolboxItem(False)>
Public Class VBWSCrud
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' The connection string is read on every call, so a change to the Temp6 entry takes effect on
    ''' the next request. If the entry is absent, the indexer returns Nothing and reading
    ''' ConnectionString throws a NullReferenceException.
    ''' </summary>
    Public Function GetConnectionString() As String
        Return ConfigurationManager.ConnectionStrings("Temp6").ConnectionString ' Database and credentials: connectionStrings in Web.config
    End Function


    ''' <summary>
    ''' Inserts one row into the table named by Tabla and returns a fixed confirmation string. Any
    ''' database error, such as a duplicate key, propagates as an exception, and then no string is
    ''' returned. Id fills the key column, which is Matricula for Alumnos and Nomina for the other
    ''' two tables.
    ''' </summary>
    <System.Web.Services.WebMethod()>
    Public Function InsertarVB(Tabla As String, Id As String, Nombre As String, Paterno As String, Materno As String, RFC As String, CURP As String, Sexo As String, clv_estado As Integer, clv_municipio As Integer, clv_localidad As Integer) As String

        ' Tabla must equal one of the three literal case labels. Any other value, including
        ' Nothing or an empty string, reaches Case Else and fails before a connection is opened.
        Select Case Tabla
            Case "Alumnos"
                Try
                    ' The command is created before the connection exists and is bound to it only
                    ' after Open, so Connection must be assigned before ExecuteNonQuery runs.
                    Dim qy_nuevo = New SqlCommand
                    Dim queryString_nuevo As String
                    Using conn As New SqlConnection(GetConnectionString())
                        conn.Open()
                        ' Values travel as parameters rather than as concatenated text, so a name
                        ' containing a quote, such as O'Brien, is stored literally. The column
                        ' list must line up one-to-one with the VALUES list.
                        queryString_nuevo =
                            "INSERT INTO [dbo].[Alumnos] ([Matricula],[Nombre],[APaterno],[AMaterno],[RFC],[CURP],[Sexo],[clv_estado],[clv_municipio],[clv_localidad]) " &
                            "VALUES(@matricula, @nombre, @aPaterno, @aMaterno, @rfc, @curp, @sexo, @clvEstado, @clvMunicipio, @clvLocalidad)"

                        qy_nuevo.CommandText = queryString_nuevo
                        qy_nuevo.Connection = conn

                        ' AddWithValue infers the SQL type from the .NET type: the String
                        ' arguments become nvarchar and the three Integer codes become int. A
                        ' String argument of Nothing leaves its parameter without a value, and SQL
                        ' Server rejects the command because that parameter was not supplied.
                        ' DBNull.Value is what maps to SQL NULL.
                        qy_nuevo.Parameters.AddWithValue("@matricula", Id)
                        qy_nuevo.Parameters.AddWithValue("@nombre", Nombre)
                        qy_nuevo.Parameters.AddWithValue("@aPaterno", Paterno)
                        qy_nuevo.Parameters.AddWithValue("@aMaterno", Materno)
                        qy_nuevo.Parameters.AddWithValue("@rfc", RFC)
                        qy_nuevo.Parameters.AddWithValue("@curp", CURP)
                        qy_nuevo.Parameters.AddWithValue("@sexo", Sexo)
                        qy_nuevo.Parameters.AddWithValue("@clvEstado", clv_estado)
                        qy_nuevo.Parameters.AddWithValue("@clvMunicipio", clv_municipio)
                        qy_nuevo.Parameters.AddWithValue("@clvLocalidad", clv_localidad)

                        ' The returned row count is discarded, and constraint violations surface
                        ' here as a SqlException.
                        qy_nuevo.ExecuteNonQuery()
                        conn.Close()
                    End Using
                Catch ex As Exception
                    ' Throw with no operand rethrows the same exception with its original stack
                    ' trace, which the ASMX runtime turns into a SOAP fault for the caller.
                    Throw
                End Try
            ' Same statement shape as the Alumnos branch, but the key column is Nomina and the
            ' parameter is @nomina.
            Case "Maestros"
                Try
                    Dim qy_nuevo = New SqlCommand()
                    Dim queryString_nuevo As String

                    Using conn As New SqlConnection(GetConnectionString())
                        conn.Open()

                        queryString_nuevo =
                            "INSERT INTO [dbo].[Maestros] ([Nomina],[Nombre],[APaterno],[AMaterno],[RFC],[CURP],[Sexo],[clv_estado],[clv_municipio],[clv_localidad]) " &
                            "VALUES(@nomina, @nombre, @aPaterno, @aMaterno, @rfc, @curp, @sexo, @clvEstado, @clvMunicipio, @clvLocalidad)"

                        qy_nuevo.CommandText = queryString_nuevo
                        qy_nuevo.Connection = conn

                        qy_nuevo.Parameters.AddWithValue("@nomina", Id)
                        qy_nuevo.Parameters.AddWithValue("@nombre", Nombre)
                        qy_nuevo.Parameters.AddWithValue("@aPaterno", Paterno)
                        qy_nuevo.Parameters.AddWithValue("@aMaterno", Materno)
                        qy_nuevo.Parameters.AddWithValue("@rfc", RFC)
                        qy_nuevo.Parameters.AddWithValue("@curp", CURP)
                        qy_nuevo.Parameters.AddWithValue("@sexo", Sexo)
                        qy_nuevo.Parameters.AddWithValue("@clvEstado", clv_estado)
                        qy_nuevo.Parameters.AddWithValue("@clvMunicipio", clv_municipio)
                        qy_nuevo.Parameters.AddWithValue("@clvLocalidad", clv_localidad)

                        qy_nuevo.ExecuteNonQuery()
                        conn.Close()
                    End Using

                Catch ex As Exception
                    Throw
                End Try

            ' Identical to the Maestros branch except for the target table, so the two must be
            ' kept in step when columns change.
            Case "Directivos"
                Try
                    Dim qy_nuevo = New SqlCommand()
                    Dim queryString_nuevo As String
                    Using conn As New SqlConnection(GetConnectionString())
                        conn.Open()

                        queryString_nuevo =
                            "INSERT INTO [dbo].[Directivos] ([Nomina],[Nombre],[APaterno],[AMaterno],[RFC],[CURP],[Sexo],[clv_estado],[clv_municipio],[clv_localidad]) " &
                            "VALUES(@nomina, @nombre, @aPaterno, @aMaterno, @rfc, @curp, @sexo, @clvEstado, @clvMunicipio, @clvLocalidad)"

                        qy_nuevo.CommandText = queryString_nuevo
                        qy_nuevo.Connection = conn

                        qy_nuevo.Parameters.AddWithValue("@nomina", Id)
                        qy_nuevo.Parameters.AddWithValue("@nombre", Nombre)
                        qy_nuevo.Parameters.AddWithValue("@aPaterno", Paterno)
                        qy_nuevo.Parameters.AddWithValue("@aMaterno", Materno)
                        qy_nuevo.Parameters.AddWithValue("@rfc", RFC)
                        qy_nuevo.Parameters.AddWithValue("@curp", CURP)
                        qy_nuevo.Parameters.AddWithValue("@sexo", Sexo)
                        qy_nuevo.Parameters.AddWithValue("@clvEstado", clv_estado)
                        qy_nuevo.Parameters.AddWithValue("@clvMunicipio", clv_municipio)
                        qy_nuevo.Parameters.AddWithValue("@clvLocalidad", clv_localidad)

                        qy_nuevo.ExecuteNonQuery()
                        conn.Close()
                    End Using

                Catch ex As Exception
                    Throw
                End Try
            Case Else
                ' The second argument names the offending parameter. Because this is raised before
                ' any SQL runs, the database is untouched.
                Throw New ArgumentException("Tabla desconocida: " & Tabla, "Tabla")
        End Select

        ' Reached only when the selected branch ran without throwing.
        Return "REGISTRO AGREGADO CON EXTITO"
    End Function

    ''' <summary>
    ''' Overwrites every non-key column of the row whose key equals Id, using the same Tabla
    ''' dispatch and key mapping as InsertarVB. The key column itself is never changed, so Id can
    ''' only select a row, not rename it.
    ''' </summary>
    <System.Web.Services.WebMethod()>
    Public Function ModificarVB(Tabla As String, Id As String, Nombre As String, Paterno As String, Materno As String, RFC As String, CURP As String, Sexo As String, clv_estado As Integer, clv_municipio As Integer, clv_localidad As Integer) As String
        Select Case Tabla
            Case "Alumnos"
                Try
                    Dim queryString As String
                    Using connection As New SqlConnection(GetConnectionString())
                        connection.Open()
                        ' The update filters on the key. If no row has that Matricula, the
                        ' statement affects zero rows without raising an error.
                        queryString = "UPDATE [dbo].[Alumnos] SET [Nombre] = @nombre, [APaterno] = @aPaterno, [AMaterno] = @aMaterno, [RFC] = @rfc, [CURP] = @curp, [Sexo] = @sexo, [clv_estado] = @clvEstado, [clv_municipio] = @clvMunicipio, [clv_localidad] = @clvLocalidad WHERE [Matricula] = @matricula"
                        ' The command sits in its own Using, so it is disposed before the
                        ' connection, which the outer End Using closes.
                        Using cmd As SqlCommand = New SqlCommand(queryString, connection)
                            cmd.Parameters.AddWithValue("@matricula", Id)
                            cmd.Parameters.AddWithValue("@nombre", Nombre)
                            cmd.Parameters.AddWithValue("@aPaterno", Paterno)
                            cmd.Parameters.AddWithValue("@aMaterno", Materno)
                            cmd.Parameters.AddWithValue("@rfc", RFC)
                            cmd.Parameters.AddWithValue("@curp", CURP)
                            cmd.Parameters.AddWithValue("@sexo", Sexo)
                            cmd.Parameters.AddWithValue("@clvEstado", clv_estado)
                            cmd.Parameters.AddWithValue("@clvMunicipio", clv_municipio)
                            cmd.Parameters.AddWithValue("@clvLocalidad", clv_localidad)
                            ' The affected-row count is not read, so an Id that matches no row
                            ' still leads to the success message. For example,
                            ' ModificarVB("Alumnos", "A999", ...) with no such Matricula returns
                            ' "REGISTRO MODIFICADO CON EXITO".
                            cmd.ExecuteNonQuery()
                        End Using
                    End Using
                Catch ex As Exception
                    Throw
                End Try
            Case "Maestros"
                Try
                    Dim queryString As String
                    Using connection As New SqlConnection(GetConnectionString())
                        connection.Open()
                        ' For Maestros the row is located by Nomina instead of Matricula.
                        queryString = "UPDATE [dbo].[Maestros] SET [Nombre] = @nombre, [APaterno] = @aPaterno, [AMaterno] = @aMaterno, [RFC] = @rfc, [CURP] = @curp, [Sexo] = @sexo, [clv_estado] = @clvEstado, [clv_municipio] = @clvMunicipio, [clv_localidad] = @clvLocalidad WHERE [Nomina] = @nomina"
                        Using cmd As SqlCommand = New SqlCommand(queryString, connection)
                            cmd.Parameters.AddWithValue("@nomina", Id)
                            cmd.Parameters.AddWithValue("@nombre", Nombre)
                            cmd.Parameters.AddWithValue("@aPaterno", Paterno)
                            cmd.Parameters.AddWithValue("@aMaterno", Materno)
                            cmd.Parameters.AddWithValue("@rfc", RFC)
                            cmd.Parameters.AddWithValue("@curp", CURP)
                            cmd.Parameters.AddWithValue("@sexo", Sexo)
                            cmd.Parameters.AddWithValue("@clvEstado", clv_estado)
                            cmd.Parameters.AddWithValue("@clvMunicipio", clv_municipio)
                            cmd.Parameters.AddWithValue("@clvLocalidad", clv_localidad)
                            cmd.ExecuteNonQuery()
                        End Using
                    End Using
                Catch ex As Exception
                    Throw
                End Try
            Case "Directivos"
                Try
                    Dim queryString As String
                    Using connection As New SqlConnection(GetConnectionString())
                        connection.Open()
                        queryString = "UPDATE [dbo].[Directivos] SET [Nombre] = @nombre, [APaterno] = @aPaterno, [AMaterno] = @aMaterno, [RFC] = @rfc, [CURP] = @curp, [Sexo] = @sexo, [clv_estado] = @clvEstado, [clv_municipio] = @clvMunicipio, [clv_localidad] = @clvLocalidad WHERE [Nomina] = @nomina"
                        Using cmd As SqlCommand = New SqlCommand(queryString, connection)
                            cmd.Parameters.AddWithValue("@nomina", Id)
                            cmd.Parameters.AddWithValue("@nombre", Nombre)
                            cmd.Parameters.AddWithValue("@aPaterno", Paterno)
                            cmd.Parameters.AddWithValue("@aMaterno", Materno)
                            cmd.Parameters.AddWithValue("@rfc", RFC)
                            cmd.Parameters.AddWithValue("@curp", CURP)
                            cmd.Parameters.AddWithValue("@sexo", Sexo)
                            cmd.Parameters.AddWithValue("@clvEstado", clv_estado)
                            cmd.Parameters.AddWithValue("@clvMunicipio", clv_municipio)
                            cmd.Parameters.AddWithValue("@clvLocalidad", clv_localidad)
                            cmd.ExecuteNonQuery()
                        End Using
                    End Using
                Catch ex As Exception
                    Throw
                End Try
            Case Else
                ' Unknown table names are rejected before any connection is opened, as in
                ' InsertarVB.
                Throw New ArgumentException("Tabla desconocida: " & Tabla, "Tabla")
        End Select
        Return "REGISTRO MODIFICADO CON EXITO"
    End Function

    ''' <summary>
    ''' Deletes the row whose key equals Id in the table named by Tabla. For example,
    ''' EliminarVB("Maestros", "123") runs DELETE FROM [dbo].[Maestros] WHERE [Nomina] = '123' and
    ''' returns the deletion message.
    ''' </summary>
    <System.Web.Services.WebMethod()>
    Public Function EliminarVB(Tabla As String, Id As String) As String

        Select Case Tabla
            Case "Alumnos"
                Try
                    Dim queryString As String

                    Using connection As New SqlConnection(GetConnectionString())
                        connection.Open()
                        ' This removes every row with that Matricula. If none match, nothing is
                        ' deleted and no error is raised.
                        queryString = "DELETE FROM [dbo].[Alumnos] WHERE [Matricula] = @matricula"
                        Using cmd As SqlCommand = New SqlCommand(queryString, connection)
                            cmd.Parameters.AddWithValue("@matricula", Id)
                            ' A delete blocked by a foreign key from another table surfaces here
                            ' as a SqlException and propagates to the caller.
                            cmd.ExecuteNonQuery()
                        End Using
                    End Using

                Catch ex As Exception
                    Throw
                End Try
            Case "Maestros"
                Try
                    Dim queryString As String

                    Using connection As New SqlConnection(GetConnectionString())
                        connection.Open()
                        queryString = "DELETE FROM [dbo].[Maestros] WHERE [Nomina] = @nomina"
                        Using cmd As SqlCommand = New SqlCommand(queryString, connection)
                            cmd.Parameters.AddWithValue("@nomina", Id)
                            cmd.ExecuteNonQuery()
                        End Using
                    End Using

                Catch ex As Exception
                    Throw
                End Try
            Case "Directivos"
                Try
                    Dim queryString As String

                    Using connection As New SqlConnection(GetConnectionString())
                        connection.Open()
                        ' Directivos, like Maestros, is keyed by Nomina.
                        queryString = "DELETE FROM [dbo].[Directivos] WHERE [Nomina] = @nomina"
                        Using cmd As SqlCommand = New SqlCommand(queryString, connection)
                            cmd.Parameters.AddWithValue("@nomina", Id)
                            cmd.ExecuteNonQuery()
                        End Using
                    End Using

                Catch ex As Exception
                    Throw
                End Try
            Case Else
                Throw New ArgumentException("Tabla desconocida: " & Tabla, "Tabla")
        End Select

        ' As in the other methods, this string is returned whether or not any row matched Id.
        Return "REGISTRO ELIMINADO CON EXITO"
    End Function
End Class
