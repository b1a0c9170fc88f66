' Stand-in for the activation web service ServizioAttivazioniSpesometro2017.asmx that the SOAP proxy in
' 002_RegistrazioneSpesometro207 (WebServiceServizioAttivazioni/Reference.vb) calls: SOAP 1.1 over HTTP
' on 127.0.0.1. It always refuses: no licence is ever verified, activated or published.
' Usage: mono ServizioAttivazioni.exe [port]   (port 8717 by default; runs until killed)
Imports System.Net
Imports System.Text
Imports System.Xml

Module Servizio
    Const NS = "http://tempuri.org/"

    ' Result of each operation; Nothing leaves the result out (no DataSet).
    ReadOnly Rifiuti As New Dictionary(Of String, String) From {
        {"VerificaLicenza", "false"}, {"CodiceAttivazione", ""}, {"AttivaLicenza", "-1"},
        {"PubblicaGUIDCliente", "false"}, {"DisattivazioneLicenza", "-1"}, {"RestituisciDataset", Nothing}}

    Sub Main(args As String())
        Dim l As New HttpListener
        l.Prefixes.Add("http://127.0.0.1:" & If(args.Length > 0, args(0), "8717") & "/")
        l.Start()
        Do
            Dim c = l.GetContext()
            Try
                Rispondi(c)
            Catch
            End Try
        Loop
    End Sub

    Sub Rispondi(c As HttpListenerContext)
        Dim corpo = "<soap:Fault><faultcode>soap:Client</faultcode><faultstring>Richiesta non riconosciuta</faultstring></soap:Fault>"
        c.Response.StatusCode = 500
        Try
            Dim op = If(c.Request.Headers("SOAPAction"), "").Trim(""""c)
            op = If(op.StartsWith(NS), op.Substring(NS.Length), "")
            Dim d As New XmlDocument
            d.Load(c.Request.InputStream)
            Dim e = d.SelectSingleNode("/*[local-name()='Envelope']/*[local-name()='Body']/*")
            If Rifiuti.ContainsKey(op) AndAlso e IsNot Nothing AndAlso e.LocalName = op AndAlso e.NamespaceURI = NS Then
                Dim r = Rifiuti(op)
                corpo = "<" & op & "Response xmlns=""" & NS & """>" & If(r Is Nothing, "", "<" & op & "Result>" & r & "</" & op & "Result>") & "</" & op & "Response>"
                c.Response.StatusCode = 200
            End If
        Catch
        End Try
        Dim b = Encoding.UTF8.GetBytes("<?xml version=""1.0"" encoding=""utf-8""?><soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/""><soap:Body>" & corpo & "</soap:Body></soap:Envelope>")
        c.Response.ContentType = "text/xml; charset=utf-8"
        c.Response.ContentLength64 = b.Length
        c.Response.OutputStream.Write(b, 0, b.Length)
        c.Response.Close()
    End Sub
End Module
