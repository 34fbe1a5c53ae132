Imports System.Net.Http
Imports Mono.Data.Sqlite
Imports Xunit

' The web methods as a caller uses them (form POST), and what lands in the stand-in's SQLite file.
Public Class VBWSCrudTests
    ''' <summary>
    ''' ASMX methods accept form POSTs at this path followed by the method name.
    ''' </summary>
    Private Const Servicio = "http://127.0.0.1:8080/VBWSCrud.asmx/"
    Private Shared ReadOnly Tablas As String() = {"Alumnos", "Maestros", "Directivos"}

    ''' <summary>
    ''' Returns the response without checking its status, so failing calls can be asserted on. The
    ''' body is buffered before PostAsync completes by default, so it stays readable after the
    ''' client is disposed.
    ''' </summary>
    Private Shared Function Enviar(metodo As String, campos As Dictionary(Of String, String)) As HttpResponseMessage
        Using client As New HttpClient()
            Return client.PostAsync(Servicio & metodo, New FormUrlEncodedContent(campos)).Result
        End Using
    End Function

    ''' <summary>
    ''' Throws on any non-success status, so a test fails at the call itself.
    ''' </summary>
    Private Shared Function Llamar(metodo As String, campos As Dictionary(Of String, String)) As String
        Dim respuesta = Enviar(metodo, campos)
        respuesta.EnsureSuccessStatusCode()
        Return respuesta.Content.ReadAsStringAsync().Result
    End Function

    ''' <summary>
    ''' Every test record shares the same fields except Id, Nombre and clv_estado.
    ''' </summary>
    Private Shared Function Campos(tabla As String, id As String, nombre As String, estado As Integer) As Dictionary(Of String, String)
        Return New Dictionary(Of String, String) From {
            {"Tabla", tabla}, {"Id", id}, {"Nombre", nombre}, {"Paterno", "Lopez"}, {"Materno", "Ruiz"},
            {"RFC", "LORA900101AB1"}, {"CURP", "LORA900101MDFPZN01"}, {"Sexo", "M"},
            {"clv_estado", CStr(estado)}, {"clv_municipio", "15"}, {"clv_localidad", "1"}}
    End Function

    ''' <summary>
    ''' Must follow the tables' column order, because Leer joins SELECT * columns. Example:
    ''' ("T1","Ana",9) gives "T1|Ana|Lopez|Ruiz|LORA900101AB1|LORA900101MDFPZN01|M|9|15|1".
    ''' </summary>
    Private Shared Function Esperado(id As String, nombre As String, estado As Integer) As String
        Return id & "|" & nombre & "|Lopez|Ruiz|LORA900101AB1|LORA900101MDFPZN01|M|" & estado & "|15|1"
    End Function

    ''' <summary>
    ''' A "T" plus 12 hex digits gives 13 characters. The ID is fresh per call, so rows left in the
    ''' persistent data file by earlier runs never collide.
    ''' </summary>
    Private Shared Function NuevoId() As String
        Return "T" & Guid.NewGuid().ToString("N").Substring(0, 12)
    End Function

    ' The record as it stands in the SQLite file, its columns joined by "|"; Nothing when there is none.
    Private Shared Function Leer(tabla As String, id As String) As String
        Using db As New SqliteConnection("Data Source=" & Environment.GetEnvironmentVariable("TEMP6_DB"))
            db.Open()
            ' Alumnos is keyed by Matricula, and the other tables by Nomina.
            Dim clave = If(tabla = "Alumnos", "[Matricula]", "[Nomina]")
            Using cmd As New SqliteCommand("SELECT * FROM [" & tabla & "] WHERE " & clave & " = @id", db)
                cmd.Parameters.AddWithValue("@id", id)
                Using r = cmd.ExecuteReader()
                    If Not r.Read() Then Return Nothing
                    ' Integers print as plain digits, so clv_estado 9 reads as "9" and matches
                    ' Esperado.
                    Return String.Join("|", Enumerable.Range(0, r.FieldCount).Select(Function(i) r.GetValue(i)))
                End Using
            End Using
        End Using
    End Function

    <Fact>
    Public Sub InsertarVB_agrega_el_registro_en_cada_tabla()
        For Each tabla In Tablas
            Dim id = NuevoId()
            Assert.Contains("REGISTRO AGREGADO CON EXTITO", Llamar("InsertarVB", Campos(tabla, id, "Ana", 9)))
            Assert.Equal(Esperado(id, "Ana", 9), Leer(tabla, id))
            ' The same Id again: the database refuses it, and the caller is not told it was added.
            Dim repetido = Enviar("InsertarVB", Campos(tabla, id, "Beatriz", 14))
            Assert.False(repetido.IsSuccessStatusCode)
            Assert.DoesNotContain("REGISTRO AGREGADO", repetido.Content.ReadAsStringAsync().Result)
            ' The stored row still holds the first insert's values, Ana and 9, not Beatriz and 14.
            Assert.Equal(Esperado(id, "Ana", 9), Leer(tabla, id))
        Next
    End Sub

    <Fact>
    Public Sub ModificarVB_cambia_solo_el_registro_con_ese_Id()
        For Each tabla In Tablas
            Dim id = NuevoId(), otro = NuevoId()
            Llamar("InsertarVB", Campos(tabla, id, "Ana", 9))
            ' The second row differs only in Id, so its being untouched shows the update is
            ' filtered by Id alone.
            Llamar("InsertarVB", Campos(tabla, otro, "Ana", 9))
            Assert.Contains("REGISTRO MODIFICADO CON EXITO", Llamar("ModificarVB", Campos(tabla, id, "Beatriz", 14)))
            Assert.Equal(Esperado(id, "Beatriz", 14), Leer(tabla, id))
            Assert.Equal(Esperado(otro, "Ana", 9), Leer(tabla, otro))
        Next
    End Sub

    <Fact>
    Public Sub EliminarVB_borra_solo_el_registro_con_ese_Id()
        For Each tabla In Tablas
            Dim id = NuevoId(), otro = NuevoId()
            Llamar("InsertarVB", Campos(tabla, id, "Ana", 9))
            Llamar("InsertarVB", Campos(tabla, otro, "Ana", 9))
            ' Deleting needs only Tabla and Id.
            Assert.Contains("REGISTRO ELIMINADO CON EXITO", Llamar("EliminarVB", New Dictionary(Of String, String) From {{"Tabla", tabla}, {"Id", id}}))
            Assert.Null(Leer(tabla, id))
            Assert.Equal(Esperado(otro, "Ana", 9), Leer(tabla, otro))
        Next
    End Sub

    <Fact>
    Public Sub Una_Tabla_que_no_existe_no_escribe_nada()
        Dim id = NuevoId()
        ' "Alumno" is not among Tablas, and the response is deliberately not checked. The test
        ' asserts only that no known table received the row.
        Enviar("InsertarVB", Campos("Alumno", id, "Ana", 9))
        For Each tabla In Tablas
            Assert.Null(Leer(tabla, id))
        Next
    End Sub
End Class
