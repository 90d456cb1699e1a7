Imports System.IO
Imports System.Data.SqlClient

''' <summary>
''' Mirrors Cliente's six property types, so each test checks one value of every type the helpers
''' map.
''' </summary>
Public Class Persona
    Public Property Nombre As String
    Public Property Saldo As Decimal
    Public Property Alta As DateTime
    Public Property Edad As Integer
    Public Property Activo As Boolean
    Public Property Foto As Byte()
End Class

' The caller's SOAP proxy as ValidaServicios sees it, late bound: Url and EstaActivo.
' A server named "inactivo..." answers False, any other but Vivo throws.
Public Class ServicioFalso
    ''' <summary>
    ''' Host and port of the only server for which EstaActivo returns True.
    ''' </summary>
    Public Vivo As String
    Public Property Url As String
    Public Function EstaActivo() As Boolean
        If Url.StartsWith("http://inactivo") Then Return False
        If Url <> "http://" & Vivo & "/Servicio.asmx" Then Throw New System.Net.WebException("no responde")
        Return True
    End Function
End Class

Public Class ToolsTests
    ''' <summary>
    ''' Builds a new instance on each call, so no test can change another test's data, such as the
    ''' Foto array.
    ''' </summary>
    Private Shared Function Ana() As Persona
        Return New Persona With {.Nombre = "Ana", .Saldo = 10.5D, .Alta = New DateTime(2020, 1, 2), .Edad = 30, .Activo = True, .Foto = {1, 2, 3}}
    End Function

    <Fact>
    Public Sub AgregaParametros_AddsOneTypedParameterPerProperty()
        Dim sql As New RG.Functions.clsSQL
        Tools.Tools.AgregaParametros(sql, Ana())
        Dim p As SqlParameterCollection = sql.Comando.Parameters
        ' One parameter for each property, named "@" plus the property name, with String to
        ' NVarChar, Decimal to Decimal, DateTime to DateTime, Integer to Int, Boolean to Bit and
        ' Byte() to VarBinary.
        Assert.Equal(6, p.Count)
        Assert.Equal(SqlDbType.NVarChar, p("@Nombre").SqlDbType)
        Assert.Equal("Ana", p("@Nombre").Value)
        Assert.Equal(SqlDbType.Decimal, p("@Saldo").SqlDbType)
        Assert.Equal(10.5D, p("@Saldo").Value)
        Assert.Equal(SqlDbType.DateTime, p("@Alta").SqlDbType)
        Assert.Equal(SqlDbType.Int, p("@Edad").SqlDbType)
        Assert.Equal(30, p("@Edad").Value)
        Assert.Equal(SqlDbType.Bit, p("@Activo").SqlDbType)
        Assert.Equal(SqlDbType.VarBinary, p("@Foto").SqlDbType)
        Assert.Equal(New Byte() {1, 2, 3}, p("@Foto").Value)
    End Sub

    <Fact>
    Public Sub LlenarClase_FillsFromRow_AndDBNullGivesDefaults()
        ' Every cell of the second row is set to DBNull so that row exercises the null path of
        ' LlenarClase.
        Dim dt As DataTable = Tools.Tools.ConvertToDataTable(New Persona() {Ana(), New Persona})
        For Each c As DataColumn In dt.Columns
            dt.Rows(1)(c) = DBNull.Value
        Next
        Dim fila As DataRow = dt.Rows(0)
        Dim p As New Persona
        Tools.Tools.LlenarClase(fila, p)
        Assert.Equal("Ana", p.Nombre)
        Assert.Equal(10.5D, p.Saldo)
        Assert.Equal(New DateTime(2020, 1, 2), p.Alta)
        Assert.Equal(30, p.Edad)
        Assert.True(p.Activo)
        Assert.Equal(New Byte() {1, 2, 3}, p.Foto)

        Dim nula As DataRow = dt.Rows(1)
        ' q starts with non-default values, so the asserts prove that DBNull overwrote them rather
        ' than leaving them as they were.
        Dim q As New Persona With {.Saldo = 5D, .Edad = 5, .Foto = {9}}
        Tools.Tools.LlenarClase(nula, q)
        ' DBNull becomes "" for String, 0 for numbers, False for Boolean and Nothing for Byte().
        Assert.Equal("", q.Nombre)
        Assert.Equal(0D, q.Saldo)
        Assert.Equal(0, q.Edad)
        Assert.False(q.Activo)
        Assert.Null(q.Foto)
    End Sub

    <Fact>
    Public Sub ConvertToDataTable_OneRowPerObjectOneColumnPerProperty()
        Dim dt As DataTable = Tools.Tools.ConvertToDataTable(New Persona() {Ana(), New Persona With {.Nombre = "Luis"}})
        Assert.Equal(2, dt.Rows.Count)
        Assert.Equal(6, dt.Columns.Count)
        Assert.Equal(GetType(Decimal), dt.Columns("Saldo").DataType)
        Assert.Equal("Luis", dt.Rows(1)("Nombre"))
        ' Passing a single object rather than an array yields a table with one row.
        Dim una As DataTable = Tools.Tools.ConvertToDataTable(CObj(Ana()))
        Assert.Equal(1, una.Rows.Count)
        Assert.Equal(30, una.Rows(0)("Edad"))
    End Sub

    <Fact>
    Public Sub XmltoDT_TakesTableAtIndex_AndNonXmlGivesEmptyTable()
        ' Index 1 selects the second element name, b; its two occurrences become two rows, and the
        ' inferred columns hold strings, hence "3" rather than 3.
        Dim dt As DataTable = Tools.Tools.XmltoDT("<raiz><a><x>1</x></a><b><y>2</y></b><b><y>3</y></b></raiz>", 1)
        Assert.Equal("b", dt.TableName)
        Assert.Equal("3", dt.Rows(1)("y"))
        Assert.Equal("Año ñu é", Tools.Tools.XmltoDT("<raiz><a><x>Año ñu é</x></a></raiz>", 0).Rows(0)("x"))
        ' Input that is not XML gives an empty table instead of an exception.
        Dim vacia As DataTable = Tools.Tools.XmltoDT("no es xml", 0)
        Assert.Equal(0, vacia.Columns.Count)
        Assert.Equal(0, vacia.Rows.Count)
    End Sub

    <Fact>
    Public Sub DTtoXML_WritesRowsWithoutDocumentElement()
        Dim dt As DataTable = Tools.Tools.ConvertToDataTable(CObj(New Persona With {.Nombre = "Ana"}))
        dt.TableName = "Persona"
        Dim xml As String = Tools.Tools.DTtoXML(dt)
        Assert.DoesNotContain("DocumentElement", xml)
        ' Rows are written directly under no DocumentElement wrapper, which is why the example
        ' program adds its own root before calling XmltoDT.
        Assert.StartsWith("<Persona>", xml.Trim())
        Assert.Contains("<Nombre>Ana</Nombre>", xml)
    End Sub

    <Fact>
    Public Sub ClasstoXML_AndXMLtoClass_RoundTrip()
        Dim xml As String = Tools.Tools.ClasstoXML(Ana())
        Assert.Contains("<Nombre>Ana</Nombre>", xml)
        Dim p As Persona = Tools.Tools.XMLtoClass(Of Persona)(xml)
        Assert.Equal("Ana", p.Nombre)
        Assert.Equal(10.5D, p.Saldo)
        Assert.Equal(New DateTime(2020, 1, 2), p.Alta)
        Assert.Equal(New Byte() {1, 2, 3}, p.Foto)
    End Sub

    <Fact>
    Public Sub Image2Bytes_AndBytes2Image_RoundTripPng()
        Dim bmp As New Bitmap(3, 2)
        ' Setting one pixel to a distinctive colour means the check after decoding tests pixel
        ' content, not only the size.
        bmp.SetPixel(2, 1, Color.FromArgb(255, 10, 20, 30))
        Dim bytes() As Byte = Tools.Tools.Image2Bytes(bmp)
        Assert.Equal(New Byte() {137, 80, 78, 71}, bytes.Take(4).ToArray())
        Dim img As Bitmap = Tools.Tools.Bytes2Image(bytes)
        Assert.Equal(bmp.Size, img.Size)
        Assert.Equal(Color.FromArgb(255, 10, 20, 30).ToArgb(), img.GetPixel(2, 1).ToArgb())
        ' A Nothing input returns Nothing rather than throwing.
        Assert.Null(Tools.Tools.Bytes2Image(Nothing))
    End Sub

    <Fact>
    Public Sub EncriptarSHA256_GivesLowercaseHex()
        ' Expected form: 64 lowercase hex characters, two for each of the 32 digest bytes.
        Assert.Equal("ba7816bf8f01cfea414140de5dae2223b00361a396177a9cb410ff61f20015ad", Tools.Tools.EncriptarSHA256("abc"))
    End Sub

    <Fact>
    Public Sub Files_ToBytesAndBack_AndChecksum()
        Dim ruta As String = Path.GetTempFileName()
        Tools.Tools.ConstruyeArchivo(ruta, System.Text.Encoding.ASCII.GetBytes("abc"))
        Assert.Equal(New Byte() {97, 98, 99}, Tools.Tools.ConvertirABytes(ruta))
        ' Base64 of the 32-byte digest gives 44 characters ending in "=".
        Assert.Equal("ungWv48Bz+pBQUDeXa4iI7ADYaOWF3qctBD/YfIAFa0=", Tools.Tools.ObtenerCheckSum_SHA256_Base64(ruta))
        ' The file is held open read-only with FileShare.Read, so the checksum must read it
        ' without asking for write access or exclusive sharing.
        Using abierto As New FileStream(ruta, FileMode.Open, FileAccess.Read, FileShare.Read)
            Assert.Equal("ungWv48Bz+pBQUDeXa4iI7ADYaOWF3qctBD/YfIAFa0=", Tools.Tools.ObtenerCheckSum_SHA256_Base64(ruta))
        End Using
        File.Delete(ruta)
    End Sub

    <Fact>
    Public Sub EncripcionV1_DecriptGivesTextBack_WithoutQuotes()
        Dim cifrado As String = Tools.Tools.EncripcionV1("Clave 123", Tools.Tools.Enumeraciones.Encript)
        Assert.NotEqual("Clave 123", cifrado)
        ' Output length equals input length, 9 characters for "Clave 123", so each input character
        ' maps to one output character.
        Assert.Equal(9, cifrado.Length)
        Assert.Equal("Clave 123", Tools.Tools.EncripcionV1(cifrado, Tools.Tools.Enumeraciones.Decript))
        ' The input is O'Ne"il; both quote characters are dropped, so decrypting gives ONeil.
        Dim conComillas As String = Tools.Tools.EncripcionV1("O'Ne""il", Tools.Tools.Enumeraciones.Encript)
        Assert.Equal("ONeil", Tools.Tools.EncripcionV1(conComillas, Tools.Tools.Enumeraciones.Decript))
    End Sub

    <Fact>
    Public Sub UrlServicio_ChoosesEachGivenAddressAndNoOther()
        Dim vistos As New HashSet(Of String)
        ' Many calls give every address a chance to appear; the sorted set must then be exactly
        ' the three inputs, so no other value is ever returned.
        For i As Integer = 1 To 200
            vistos.Add(Tools.Tools.UrlServicio("a:1", "b:2", "c:3"))
        Next
        Assert.Equal(New String() {"a:1", "b:2", "c:3"}, vistos.OrderBy(Function(s) s).ToArray())
    End Sub

    <Fact>
    Public Sub ValidaServicios_FindsTheLiveServer_OrFalseWhenAllThrow()
        ' Typed As Object so that ws.Url below is read late bound, as ValidaServicios accepts
        ' either this fake or a real proxy.
        Dim ws As Object = New ServicioFalso With {.Vivo = "vivo:8080"}
        ' muerto:1 throws and vivo:8080 answers True; Url is left on the live server, so the
        ' search stops at the first True.
        Assert.True(Tools.Tools.ValidaServicios(ws, "/Servicio.asmx", "muerto:1", "vivo:8080", "muerto:2"))
        Assert.Equal("http://vivo:8080/Servicio.asmx", ws.Url)
        ' Every server throws, and the exceptions are caught and turned into False.
        Assert.False(Tools.Tools.ValidaServicios(ws, "/Servicio.asmx", "muerto:1", "muerto:2"))
    End Sub

    <Fact>
    Public Sub ValidaServicios_FalseWhenAllAnswerInactive_OrRepeatedAddressesThrow()
        ' Servers that answer False or repeat an address must still end in False; ValidaAPlazo
        ' turns an endless retry into a test failure.
        Assert.False(ValidaAPlazo(New ServicioFalso, "inactivo:1", "inactivo:2"))
        Assert.False(ValidaAPlazo(New ServicioFalso, "muerto:1", "muerto:1"))
    End Sub

    ' Fails, not hangs, when ValidaServicios never returns.
    Private Shared Function ValidaAPlazo(ws As Object, ParamArray servers() As String) As Boolean
        ' Runs on the thread pool; Wait returns False after 10 seconds if the call has not
        ' finished, so the assert fails instead of blocking, and Result is read only after
        ' completion.
        Dim t As Task(Of Boolean) = Task.Run(Function() Tools.Tools.ValidaServicios(ws, "/Servicio.asmx", servers))
        Assert.True(t.Wait(10000), "ValidaServicios no termina")
        Return t.Result
    End Function
End Class
