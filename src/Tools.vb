Imports RG.Functions
Imports System.IO
Imports SH = System.Security.Cryptography

Public Class Tools
    Sub New()

    End Sub

    Public Enum Enumeraciones
        Encript
        Decript
    End Enum
    ''' <summary>
    ''' Creada para agregar parámetros de forma automática
    ''' </summary>
    ''' <typeparam name="T">Tipos primarios de datos. Int32, String, DateTime, decimal</typeparam>
    ''' <param name="objSQL">objeto pasado como referencia de la clase RG.Functions.clsSQL</param>
    ''' <param name="obj">objeto que contenga propiedades de tipo primario</param>
    ''' <remarks>20111011 - Creación</remarks>
    Public Shared Sub AgregaParametros(Of T)(ByRef objSQL As RG.Functions.clsSQL, obj As T)
        Dim propiedades() As System.Reflection.PropertyInfo = obj.GetType.GetProperties
        For Each Prop As System.Reflection.PropertyInfo In propiedades
            Dim tipo As Type = Prop.PropertyType
            If tipo Is GetType(Decimal) Then
                objSQL.AgregarParametro(Prop.Name, clsSQL.TipoDato.Dec, Prop.GetValue(obj, Nothing))
            ElseIf tipo Is GetType(String) Then
                objSQL.AgregarParametro(Prop.Name, clsSQL.TipoDato.Str, Prop.GetValue(obj, Nothing))
            ElseIf tipo Is GetType(DateTime) Then
                objSQL.AgregarParametro(Prop.Name, clsSQL.TipoDato.Fecha, Prop.GetValue(obj, Nothing))
            ElseIf tipo Is GetType(Int32) Then
                objSQL.AgregarParametro(Prop.Name, clsSQL.TipoDato.Int, Prop.GetValue(obj, Nothing))
            ElseIf tipo Is GetType(Boolean) Then
                objSQL.AgregarParametro(Prop.Name, clsSQL.TipoDato.Boolean, Prop.GetValue(obj, Nothing))
            ElseIf tipo Is GetType(Byte()) Then
                objSQL.AgregarParametro(Prop.Name, clsSQL.TipoDato.Binary, Prop.GetValue(obj, Nothing))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Creada para llenar los datos de una clase asumiendo que su tabla en la base antes tiene un store que llene una clase igual.
    ''' </summary>
    ''' <typeparam name="T">Plantilla de una clase primaria de datos.</typeparam>
    ''' <param name="dr">Fila de un DataTable que se pasa por referencia para asignar las propiedades de la clase.</param>
    ''' <param name="Clase">Debe ser la misma clase que la tabla de la base a la que hace referencia la consulta</param>
    ''' <remarks>20111004 - Creación | 20111011 - Se agrega validación de nulos y se corrigió el error en el constructor de fechas. | 20111230 - Se agrega soporte para objeros binarios.</remarks>
    Public Shared Sub LlenarClase(Of T)(ByRef dr As DataRow, ByRef Clase As T)
        Dim propiedades() As System.Reflection.PropertyInfo = Clase.GetType.GetProperties()
        For Each Prop As System.Reflection.PropertyInfo In propiedades
            Dim tipo As Type = Prop.PropertyType
            If tipo Is GetType(Decimal) Then
                Prop.SetValue(Clase, Valor(dr, Prop.Name, 0D), Nothing)
            ElseIf tipo Is GetType(String) Then
                Prop.SetValue(Clase, Valor(dr, Prop.Name, ""), Nothing)
            ElseIf tipo Is GetType(DateTime) Then
                Prop.SetValue(Clase, Valor(dr, Prop.Name, Now), Nothing)
            ElseIf tipo Is GetType(Int32) Then
                Prop.SetValue(Clase, Valor(dr, Prop.Name, 0), Nothing)
            ElseIf tipo Is GetType(Boolean) Then
                Prop.SetValue(Clase, Valor(dr, Prop.Name, False), Nothing)
            ElseIf tipo Is GetType(Byte()) Then
                Prop.SetValue(Clase, Valor(dr, Prop.Name, Nothing), Nothing)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Creada para crear una tabla de datos de acuerdo a las propiedades de un arreglo de objetos
    ''' </summary>
    ''' <param name="array">Arreglo de objetos del que se sacará la información</param>
    ''' <returns>Un DataTable</returns>
    ''' <remarks>20131004 - creción</remarks>
    Public Shared Function ConvertToDataTable(ByVal array() As Object)
        Dim propiedades() As System.Reflection.PropertyInfo = array.GetType.GetElementType.GetProperties()
        Dim dt As DataTable = CreateDataTable(propiedades)
        If array.Length <> 0 Then
            For Each obj As Object In array
                FillData(propiedades, dt, obj)
            Next
        End If
        Return dt
    End Function
    Public Shared Function ConvertToDataTable(ByVal obj)
        Dim propiedades() As System.Reflection.PropertyInfo = obj.GetType.GetProperties()
        Dim dt As DataTable = CreateDataTable(propiedades)
        FillData(propiedades, dt, obj)
        Return dt
    End Function
    Private Shared Function CreateDataTable(ByVal propiedades() As System.Reflection.PropertyInfo)
        Dim dt As New DataTable
        For Each prop As System.Reflection.PropertyInfo In propiedades
            Dim Columna As New DataColumn
            Columna.ColumnName = prop.Name
            Columna.DataType = prop.PropertyType
            dt.Columns.Add(Columna)
        Next
        Return dt
    End Function
    Private Shared Sub FillData(ByVal Propiedades() As System.Reflection.PropertyInfo, ByRef dt As DataTable, ByVal obj As Object)
        Dim Fila As DataRow = dt.NewRow
        For Each prop As System.Reflection.PropertyInfo In Propiedades
            Fila(prop.Name) = prop.GetValue(obj, Nothing)
        Next
        dt.Rows.Add(Fila)
    End Sub
    ''' <summary>
    ''' Creada para convertir un XML en un DataTable
    ''' </summary>
    ''' <param name="StrXML">String que contenga un XML válido</param>
    ''' <param name="index">Tabla que se tomará en cuenta, por default la primera</param>
    ''' <returns>DataTable con el contenido</returns>
    ''' <remarks>20111221 - Creación</remarks>
    Public Shared Function XmltoDT(ByVal StrXML As String, ByVal index As Integer) As DataTable
        Dim DT As New DataTable
        Dim txt As Stream
        Try
            Dim DS As New DataSet
            Dim byt() As Byte
            byt = System.Text.Encoding.UTF8.GetBytes(StrXML)
            txt = New MemoryStream(byt)
            DS.ReadXml(txt)
            DT = DS.Tables(index)

        Catch ex As Exception

        Finally
            If Not txt Is Nothing Then txt.Close()
        End Try
        Return DT
    End Function
    ''' <summary>
    ''' Creada para convertir las clases en formato Xml
    ''' </summary>
    ''' <typeparam name="T">Clases primarias o ifnormáticas</typeparam>
    ''' <param name="str">Referencia de tipo string que representa un Xml</param>
    ''' <returns>Retorna lkas clases que se generen del XML.</returns>
    ''' <remarks>20120201 - Se crea | 20120421 - Se parametriza el método</remarks>
    Public Shared Function XMLtoClass(Of T As Class)(ByRef str As String) As T
        Dim serializador As New System.Xml.Serialization.XmlSerializer(GetType(T)) 'Clase que trae el serializador 
        Dim sr As New StringReader(str) 'Pasamos el xml a un lector 
        Dim cls As T = TryCast(serializador.Deserialize(sr), T) 'convertimos el xml a la clase equivalente
        Return cls 'Se devuelve la clase deserializada.
    End Function
    ''' <summary>
    ''' Creada para convertir una clase en un xml
    ''' </summary>
    ''' <typeparam name="T">Clases normales</typeparam>
    ''' <param name="c">Clase que se conviertará en XML</param>
    ''' <returns>String que contine el XML generado</returns>
    ''' <remarks>20120201 - Se crea | 20120421 - Se parametriza el método</remarks>
    Public Shared Function ClasstoXML(Of T As Class)(ByVal c As T) As String
        Dim xml As String = ""
        Using stringwriter As New StringWriter()
            Dim xmlseri As New System.Xml.Serialization.XmlSerializer(GetType(T)) 'obtenemos el serializador que, cabe mencionar, de necesita importar este namespace  
            xmlseri.Serialize(stringwriter, c) 'hacemos la conversión a string 
            xml = stringwriter.ToString()
        End Using
        Return xml
    End Function
    ''' <summary>
    ''' Creada para convertir un DataTable a XML
    ''' </summary>
    ''' <param name="dt">DataTable que se conviertirá</param>
    ''' <returns>String que contiene a el XML.</returns>
    ''' <remarks>20120113 - Creación |
    ''' 20121105 Se quita el DocumentElement para todos los metodos en el que se usa esta función</remarks>
    Public Shared Function DTtoXML(ByVal dt As DataTable) As String
        Dim writer As New StringWriter()
        dt.WriteXml(writer, XmlWriteMode.IgnoreSchema) 'cambio importante para evitar el envio del esquema del XML
        Return writer.ToString.Replace("<DocumentElement>", "").Replace("</DocumentElement>", "")
    End Function
    ''' <summary>
    ''' Convierte un objeto de tipo Image a un Arreglo de bytes
    ''' </summary>
    Public Shared Function Image2Bytes(ByVal img As Image) As Byte()
        Dim ImgFile As String
        Dim FileLength As Integer
        Dim FS As FileStream
        Dim mArrImageBytes() As Byte

        Dim rnd As New Random()
        Dim num As Integer = rnd.Next(1, 999999)
        ImgFile = System.AppDomain.CurrentDomain.BaseDirectory + "\" + Format(Now, "yyyyMMddhhmmss") & num
        FS = New FileStream(ImgFile, FileMode.OpenOrCreate, FileAccess.ReadWrite)
        Try
            img.Save(FS, System.Drawing.Imaging.ImageFormat.Png)
            FS.Position = 0
            FileLength = CInt(FS.Length)
            ReDim mArrImageBytes(FileLength - 1)
            FS.Read(mArrImageBytes, 0, FileLength)
        Finally
            FS.Close()

            If System.IO.File.Exists(ImgFile) Then
                System.IO.File.Delete(ImgFile)
            End If
        End Try

        Return mArrImageBytes
    End Function
    ''' <summary>
    ''' Convierte un arreglo de bytes en una imagen de tipo Image
    ''' </summary>
    ''' <param name="bytes">Arreglo de bytes que representan a una imagen</param>
    ''' <returns>Un objeto de tipo Image o Nothing</returns>
    Public Shared Function Bytes2Image(ByVal bytes As Byte()) As Image
        If bytes Is Nothing Then
            Return Nothing
        End If
        Dim ms As New MemoryStream(bytes)
        Dim objImage As Bitmap = Nothing
        Try
            objImage = New Bitmap(ms)
        Catch ex As Exception
            Debug.WriteLine(ex.Message)
        End Try
        Return objImage
    End Function

    ''' <summary>
    ''' Encrypta el texto pasado a un formato no legible y no asignado. es seguro.
    ''' </summary>
    ''' <param name="cadena">Texto legible</param>
    ''' <returns>string no legible con numeros y letras</returns>
    Public Shared Function EncriptarSHA256(ByVal cadena As String) As String
        Dim sha As SH.SHA256 = SH.SHA256.Create() 'extancia para utilizar el sha256
        'el método ComputeHash() es una función que NO sólo encriptar sino que protege los datos y le asigna un valor único una vez encriptados; y está en el espacio de nombres indicado.
        'conviertmos el string a arreglo de bytes
        Dim bt() As Byte = System.Text.Encoding.ASCII.GetBytes(cadena)
        'ahora encriptamos...
        Dim hash() As Byte = sha.ComputeHash(bt) 'la encriptación se hace sobre arreglos de bytes!!!
        Return LeerBytes(hash)
    End Function
    ''' <summary>
    ''' Calculará el valor Hash de un archivo mediante SHA256
    ''' </summary>
    ''' <param name="Archivo">Ruta del archivo</param>
    ''' <returns>Valor Hash de tipo String</returns>
    ''' <remarks>20120224 - Función creada | 20141112 - Se cambia la forma de encriptar para ISO y el Formato correcto de nombre de funciones.</remarks>
    Public Shared Function ObtenerCheckSum_SHA256_Base64(ByVal Archivo As String) As String
        Dim OArchivo As FileStream
        Dim InfoArchivo As New FileInfo(Archivo)
        Dim sha As SH.SHA256 = SH.SHA256.Create() 'extancia para utilizar el sha256
        OArchivo = InfoArchivo.Open(FileMode.Open, FileAccess.Read, FileShare.Read)
        OArchivo.Position = 0
        Dim Hash As Byte() = sha.ComputeHash(OArchivo)
        OArchivo.Close()
        Return Convert.ToBase64String(Hash)
    End Function
    ''' <summary>
    ''' Creada para pasar un archivo a un Arreglo de bytes
    ''' </summary>
    ''' <param name="pathSource">Ruta del archivo a Convertir</param>
    ''' <returns>Un arreglo de bytes</returns>
    ''' <remarks>20111021 - Clase creada | 20141112 - Formato correcto de las funciones.</remarks>
    Public Shared Function ConvertirABytes(ByVal pathSource As String) As Byte()
        Using sourceFile As New FileStream(pathSource, FileMode.Open, FileAccess.Read)
            Dim bytes(sourceFile.Length - 1) As Byte
            sourceFile.Read(bytes, 0, sourceFile.Length)
            sourceFile.Close()
            Return bytes
        End Using
    End Function
    ''' <summary>
    ''' Construye un archivo a partir de un arreglo de bytes
    ''' </summary>
    ''' <param name="FileName">String. Nombre del archivo a construir</param>
    ''' <param name="bytes">Arreglo de bytes</param>
    ''' <remarks>20140314 - Creación</remarks>
    Public Shared Sub ConstruyeArchivo(ByVal FileName As String, ByVal bytes As Byte())
        Using fileStream As New FileStream(FileName, FileMode.Create, FileAccess.Write)
            fileStream.Write(bytes, 0, bytes.Length)
            fileStream.Close()
        End Using
    End Sub

    ''' <summary>
    ''' Antes llamado EncryptEx
    ''' <para>Función creada para encriptar y desencriptar contraseñas y claves.</para>
    ''' <para>______________________________________________________________________________________</para>
    ''' <para>Para obtener buenos resultados se podrán encriptar sólo letras, números y caracteres</para>
    ''' <para>que se encuentren en el diccionario de la función !!! </para>
    ''' <para>______________________________________________________________________________________</para>
    ''' </summary>
    ''' <param name="Cadena">String</param>
    ''' <param name="Encriptar">Para encriptar =True, para desencriptar = False</param>
    ''' <returns>String encriptado</returns>
    ''' <remarks>(20120329) Se implementan algoritmos para Encriptar y desencriptar pasandolos como encriptados a desencriptados o viceversa, es mejor usar los programas principales para realizar esto pues el parámetro anterior (funcionaba) sólo era ocupable para la llamada externa de la función. | (20140128 - Modificación en el nombre del método, antes llamado EncryptEx.) | (20150119 - Modificación en alias de enumerables y su invocación.)</remarks>
    Public Shared Function EncripcionV1(ByVal Cadena As String, ByVal Encriptar As Enumeraciones) As String
        Dim Codigo_EnT As String = ""
        Dim Codigo_DeT As String = ""
        Cadena = Replace(Replace(Cadena, """", ""), "'", "") 'evitamos que se envie cualquier comilla doble
        'para encriptar o desencriptar algun texto con este programa se requiere un arreglo de texto o diccionarios, cambiando sus caracteres por el mismo (no shift.)

        Dim Diccionario As String = "PaAsSdDfFgGhH<>@01928$%&/\|°¬ ()=¿?¡qQwWeErRt34756!#TyYuUiIoOpjJkKlLñÑzZxXcCvVbBnNmM,;.:-_{}[]^`´+¨*~"


        '--------------------------- Primer Paso ------------------------------
        Dim I As Integer
        For I = 1 To Len(Cadena)
            Codigo_EnT = Codigo_EnT & Diccionario
        Next I

        '------------------------ Encriptar -------------------------------
        If Encriptar = Enumeraciones.Encript Then
            For I = Len(Cadena) To 1 Step -1
                Codigo_DeT = Codigo_DeT & Mid(Codigo_EnT, InStr(1, Codigo_EnT, Mid(Cadena, I, 1), CompareMethod.Binary) + Len(Cadena), 1) 'buscamos la letra en la cadena 
            Next
        Else '------------------------ Desencriptar -----------------------
            For I = Len(Cadena) To 1 Step -1
                Codigo_DeT = Codigo_DeT & Mid(Codigo_EnT, InStr(1 + Len(Cadena), Codigo_EnT, Mid(Cadena, I, 1), CompareMethod.Binary) - Len(Cadena), 1) 'buscamos la letra en la cadena 
            Next
        End If
        Return Codigo_DeT
    End Function
    ''' <summary>
    ''' Verifica la disponibilidad de un servicio que se encuentre en la raiz del servidor y con extensión 'WSDL'
    ''' </summary>
    ''' <param name="ws">Objeto que se utilizará se crea un elemento dinámico</param>
    ''' <param name="Servers">Enviar todos las posibles rutas en que se encuentra el servicio</param>
    ''' <returns>Verdadero o falso, indicando que el servicio está disponible o no</returns>
    ''' <remarks>20170926 - Creación</remarks>
    Public Shared Function ValidaServicios(ByRef ws As Object, ByVal RutaServicio As String, ParamArray ByVal Servers() As String) As Boolean
        Dim RepetidosEncontrados As New List(Of String)
        Dim Encontrado As Boolean = False
        While Encontrado = False
            Dim Server As String = UrlServicio(Servers)
            Dim Url As String
            If Not RepetidosEncontrados.Count = Servers.Distinct().Count() Then
                While RepetidosEncontrados.Contains(Server) = True
                    Server = UrlServicio(Servers)
                End While
                Url = "http://" + Server + RutaServicio
                ws.Url = Url
                Try
                    If ws.EstaActivo = True Then
                        Encontrado = True
                        Return True
                    End If
                    RepetidosEncontrados.Add(Server)
                Catch ex As Exception
                    RepetidosEncontrados.Add(Server)
                    Encontrado = False
                End Try
            Else
                Encontrado = True
                Return False
            End If
        End While
    End Function
    ''' <summary>
    ''' Da un ip que se elige de manera aleatoria entre la cadena especificada
    ''' </summary>
    ''' <param name="Urls">Direcciones web, ips, etc, de servidores</param>
    ''' <returns>Un elemento string que se eligió de manera aleatoria</returns>
    ''' <remarks>20170812 - Creación</remarks>
    Public Shared Function UrlServicio(ParamArray ByVal Urls() As String) As String
        Dim IP_aleatoria As Integer
        Dim Posiciones As Integer
        Dim Servidores As New List(Of String)
        Servidores.Add("")
        For Each Url As String In Urls
            Servidores.Add(Url)
        Next
        Posiciones = Servidores.Count() - 1
        Randomize()
        IP_aleatoria = Int(Posiciones * Rnd() + 1)
        Return Servidores(IP_aleatoria)
    End Function
    Private Shared Function LeerBytes(ByVal byts() As Byte) As String
        Dim Local As String = ""
        For i As Integer = 0 To byts.Length() - 1
            Local += String.Format("{0:X2}", byts(i))
        Next
        Return Local.ToLower()
    End Function
    Private Shared Function Valor(ByVal dr As DataRow, ByVal campo As String, ByVal valorDefault As Object) As Object
        Try
            Return IIf(IsDBNull(dr(campo)), valorDefault, dr(campo))
        Catch ex As Exception
            Return valorDefault
        End Try
    End Function

End Class
