Imports System.IO
Imports System.Web.Services
Imports System.Web.Services.Protocols

''' <summary>
''' Sample record whose six properties cover String, Decimal, DateTime, Integer, Boolean and Byte(),
''' so each Tools call below handles one value of each of those types.
''' </summary>
Public Class Cliente
    Public Property Nombre As String
    Public Property Saldo As Decimal
    Public Property Alta As DateTime
    Public Property Edad As Integer
    Public Property Activo As Boolean
    Public Property Foto As Byte()
End Class

' The caller's SOAP proxy, as one generated from the service's WSDL would be.
<WebServiceBinding(Name:="ServicioSoap", Namespace:="http://tempuri.org/")>
Public Class ServicioProxy
    Inherits SoapHttpClientProtocol

    ''' <summary>
    ''' The SOAP action and both namespaces must match the service's binding for the request to be
    ''' routed to EstaActivo.
    ''' </summary>
    <SoapDocumentMethod("http://tempuri.org/EstaActivo", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/")>
    Public Function EstaActivo() As Boolean
        ' EstaActivo takes no arguments, so an empty array is sent; Invoke returns the response
        ' parts, and element 0 is the boolean result, converted with CBool.
        Return CBool(Me.Invoke("EstaActivo", New Object() {})(0))
    End Function
End Class

Module Program
    ''' <summary>
    ''' Runs each Tools helper once on sample data and prints the result; the server check runs only
    ''' when server addresses are passed on the command line.
    ''' </summary>
    Sub Main(ByVal args() As String)
        Dim cliente As New Cliente With {.Nombre = "Ana", .Saldo = 10.5D, .Alta = New DateTime(2020, 1, 2), .Edad = 30, .Activo = True, .Foto = {1, 2, 3}}

        Dim sql As New RG.Functions.clsSQL
        Tools.Tools.AgregaParametros(sql, cliente)
        For Each p As SqlClient.SqlParameter In sql.Comando.Parameters
            Console.WriteLine("AgregaParametros: {0} {1} = {2}", p.ParameterName, p.SqlDbType, p.Value)
        Next

        ' The second Cliente sets only Nombre, so its other columns hold the type defaults; the
        ' table gets one row per object and one column per property.
        Dim dt As DataTable = Tools.Tools.ConvertToDataTable(New Cliente() {cliente, New Cliente With {.Nombre = "Luis"}})
        Console.WriteLine("ConvertToDataTable: {0} filas, {1} columnas", dt.Rows.Count, dt.Columns.Count)
        Dim fila As DataRow = dt.Rows(0)
        Dim copia As New Cliente
        Tools.Tools.LlenarClase(fila, copia)
        Console.WriteLine("LlenarClase: {0} {1} {2}", copia.Nombre, copia.Saldo, copia.Edad)

        ' DTtoXML names each row element after the table, so the rows come out as Cliente
        ' elements.
        dt.TableName = "Cliente"
        Dim xmlTabla As String = Tools.Tools.DTtoXML(dt)
        Console.WriteLine("DTtoXML: " & xmlTabla)
        ' DTtoXML writes rows without a wrapping element, so they are enclosed in Datos to give
        ' the string a single root; index 0 takes the first table read from it.
        Console.WriteLine("XmltoDT: {0} filas", Tools.Tools.XmltoDT("<Datos>" & xmlTabla & "</Datos>", 0).Rows.Count)

        Dim xml As String = Tools.Tools.ClasstoXML(cliente)
        Console.WriteLine("ClasstoXML: " & xml)
        Console.WriteLine("XMLtoClass: " & Tools.Tools.XMLtoClass(Of Cliente)(xml).Nombre)

        ' A blank 4 by 3 bitmap is encoded and decoded, so the printed size should read back as 4
        ' by 3.
        Dim bytes() As Byte = Tools.Tools.Image2Bytes(New Bitmap(4, 3))
        Console.WriteLine("Image2Bytes: {0} bytes; Bytes2Image: {1}", bytes.Length, Tools.Tools.Bytes2Image(bytes).Size)

        Console.WriteLine("EncriptarSHA256: " & Tools.Tools.EncriptarSHA256("abc"))
        ' GetTempFileName creates an empty file, which ConstruyeArchivo overwrites and File.Delete
        ' removes once it has been read and hashed.
        Dim archivo As String = Path.GetTempFileName()
        Tools.Tools.ConstruyeArchivo(archivo, New Byte() {97, 98, 99})
        Console.WriteLine("ConvertirABytes: " & BitConverter.ToString(Tools.Tools.ConvertirABytes(archivo)))
        Console.WriteLine("ObtenerCheckSum_SHA256_Base64: " & Tools.Tools.ObtenerCheckSum_SHA256_Base64(archivo))
        File.Delete(archivo)

        ' Decript must give back the text passed to Encript.
        Dim cifrado As String = Tools.Tools.EncripcionV1("Clave 123", Tools.Tools.Enumeraciones.Encript)
        Console.WriteLine("EncripcionV1: {0} -> {1}", cifrado, Tools.Tools.EncripcionV1(cifrado, Tools.Tools.Enumeraciones.Decript))
        ' Returns one of the three addresses; repeated calls can return any of them.
        Console.WriteLine("UrlServicio: " & Tools.Tools.UrlServicio("servidor1", "servidor2", "servidor3"))

        If args.Length > 0 Then
            Dim ws As New ServicioProxy
            Console.WriteLine("ValidaServicios: {0} {1}", Tools.Tools.ValidaServicios(ws, "/Servicio.asmx", args), ws.Url)
        End If
    End Sub
End Module
