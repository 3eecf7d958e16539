Namespace alroza_es_GetFormaFromImagen

    'Proxy del servicio web de lectura de forma; la URL viene de My.Settings
    <System.Web.Services.WebServiceBindingAttribute(Name:="Service1Soap", [Namespace]:="http://tempuri.org/")>
    Partial Public Class Service1
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        Public Sub New()
            MyBase.New()
            Me.Url = Global.ScanAndSave.My.MySettings.Default.ScanAndSave_alroza_es_GetFormaFromImagen_Service1
        End Sub

        ''' <summary>
        ''' Sends the image (Base64 of its gzip) with the DatosAdicionales in datos; datos comes back
        ''' holding the FormaMontura XML, and the result is Base64 of the gzipped BMP preview.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetFormaFromImagen")>
        Public Function GetFormaFromImagen(ByVal imagen As String, ByRef datos As String) As String
            Dim results() As Object = Me.Invoke("GetFormaFromImagen", New Object() {imagen, datos})
            datos = CType(results(1), String)
            Return CType(results(0), String)
        End Function
    End Class
End Namespace
