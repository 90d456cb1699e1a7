' Stand-in for the maker's own SOAP web service, which cannot be had: it listens on localhost at
' the port given on its command line and answers the SOAP 1.1 call EstaActivo (namespace
' http://tempuri.org/) with true, as the real service does while it is up.
' Run: mono stubs/EstaActivo/bin/Debug/net48/EstaActivo.exe 8081
Imports System.Net
Imports System.Text

Module Servicio
    Const Respuesta As String = "<?xml version=""1.0"" encoding=""utf-8""?>" &
        "<soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/"">" &
        "<soap:Body><EstaActivoResponse xmlns=""http://tempuri.org/"">" &
        "<EstaActivoResult>true</EstaActivoResult></EstaActivoResponse></soap:Body></soap:Envelope>"

    Sub Main(ByVal args() As String)
        Dim oyente As New HttpListener
        oyente.Prefixes.Add("http://localhost:" & args(0) & "/")
        oyente.Start()
        Console.WriteLine("EstaActivo escucha en http://localhost:" & args(0) & "/")
        While True
            Dim contexto As HttpListenerContext = oyente.GetContext()
            Dim cuerpo() As Byte = Encoding.UTF8.GetBytes(Respuesta)
            contexto.Response.ContentType = "text/xml; charset=utf-8"
            contexto.Response.ContentLength64 = cuerpo.Length
            contexto.Response.OutputStream.Write(cuerpo, 0, cuerpo.Length)
            contexto.Response.Close()
        End While
    End Sub
End Module
