' Stand-in for the shape-reading web service (Service1.GetFormaFromImagen), which can't be reached
' from here: a SOAP endpoint on localhost that reads the frame shape from the dark pixels of the
' image. Usage: mono ShapeService.exe [port]   (default 8095, as the program's setting)
Module Service1
    Private ReadOnly Tempuri As XNamespace = "http://tempuri.org/"
    Private ReadOnly Soap As XNamespace = "http://schemas.xmlsoap.org/soap/envelope/"
    Private Const NRadios As Integer = 360

    Sub Main(ByVal args() As String)
        Dim puerto = If(args.Length > 0, args(0), "8095")
        Dim oyente As New Net.HttpListener
        oyente.Prefixes.Add("http://localhost:" & puerto & "/")
        oyente.Start()
        Console.WriteLine("Shape service stand-in on port " & puerto)
        Do
            Dim contexto = oyente.GetContext()
            Dim respuesta As Byte()
            Try
                Dim peticion = XDocument.Load(contexto.Request.InputStream)
                Dim datos = CStr(peticion.Descendants(Tempuri + "datos").FirstOrDefault())
                Console.WriteLine("Received " & datos)
                Dim preview = GetFormaFromImagen(CStr(peticion.Descendants(Tempuri + "imagen").Single()), datos)
                respuesta = Text.Encoding.UTF8.GetBytes(New XElement(Soap + "Envelope", New XElement(Soap + "Body",
                    New XElement(Tempuri + "GetFormaFromImagenResponse",
                        New XElement(Tempuri + "GetFormaFromImagenResult", preview),
                        New XElement(Tempuri + "datos", datos)))).ToString(SaveOptions.DisableFormatting))
                contexto.Response.ContentType = "text/xml; charset=utf-8"
            Catch ex As Exception
                Console.WriteLine(ex)
                contexto.Response.StatusCode = 500
                respuesta = Text.Encoding.UTF8.GetBytes(ex.Message)
            End Try
            contexto.Response.OutputStream.Write(respuesta, 0, respuesta.Length)
            contexto.Response.Close()
        Loop
    End Sub

    ''' <summary>Reads the shape of the image (Base64 of its gzip): datos comes in as the
    ''' DatosAdicionales and goes back as the FormaMontura XML; returns the preview BMP with the
    ''' outline drawn, gzipped and in Base64.</summary>
    Function GetFormaFromImagen(ByVal imagen As String, ByRef datos As String) As String
        Dim llamada = Now
        Dim recibida As New IO.MemoryStream
        Using gz As New IO.Compression.GZipStream(New IO.MemoryStream(Convert.FromBase64String(imagen)), IO.Compression.CompressionMode.Decompress)
            gz.CopyTo(recibida)
        End Using
        Using bmp As New Bitmap(recibida)
            Dim oscuro = PixelesOscuros(bmp)
            Dim radios = RadiosDesdeCentro(oscuro, bmp.Width, bmp.Height)
            Dim resultado = If(radios Is Nothing,
                New XElement("Resultado", New XAttribute("NError", 1), "ERROR: no hay forma en la imagen"),
                New XElement("Resultado", New XAttribute("NError", 0), "EXITO"))
            Dim forma As New XElement("FormaMontura")
            If Not String.IsNullOrEmpty(datos) Then forma.Add(XElement.Parse(datos))
            forma.Add(New XElement("DatosProceso", resultado,
                New XElement("TSLlamada", llamada.ToString("o")), New XElement("TSReturn", Now.ToString("o"))))
            forma.Add(New XElement("ParametrosEntrada",
                New XElement("ImagenEntrada", New XAttribute("default", "false"), bmp.Width & "x" & bmp.Height),
                New XElement("FicherosSalida", New XAttribute("default", "true"), "BMP"),
                New XElement("NRadios", New XAttribute("default", "true"), NRadios)))
            If radios IsNot Nothing Then
                forma.Add(New XElement("Muestras", New XAttribute("N", NRadios),
                    radios.Select(Function(r, i) New XElement("M", New XAttribute("i", i),
                        New XElement("Angulo", Decimales(i * 360.0 / NRadios)), New XElement("Radio", Decimales(r.Item1))))))
            End If
            datos = forma.ToString(SaveOptions.DisableFormatting)
            Dim salida As New IO.MemoryStream
            Using vista As New Bitmap(bmp), g = Graphics.FromImage(vista), gz As New IO.Compression.GZipStream(salida, IO.Compression.CompressionMode.Compress)
                If radios IsNot Nothing Then g.DrawPolygon(New Pen(Color.Red, 3), radios.Select(Function(r) r.Item2).ToArray())
                vista.Save(gz, Imaging.ImageFormat.Bmp)
            End Using
            Return Convert.ToBase64String(salida.ToArray())
        End Using
    End Function

    Private Function Decimales(ByVal valor As Double) As String
        Return valor.ToString("0.0000", Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>Dark means a mean of red, green and blue under half.</summary>
    Private Function PixelesOscuros(ByVal bmp As Bitmap) As Boolean(,)
        Dim area = New Rectangle(0, 0, bmp.Width, bmp.Height)
        Dim datos = bmp.LockBits(area, Imaging.ImageLockMode.ReadOnly, Imaging.PixelFormat.Format32bppArgb)
        Dim argb(bmp.Width * bmp.Height - 1) As Integer
        Runtime.InteropServices.Marshal.Copy(datos.Scan0, argb, 0, argb.Length)
        bmp.UnlockBits(datos)
        Dim oscuro(bmp.Width - 1, bmp.Height - 1) As Boolean
        For y = 0 To bmp.Height - 1
            For x = 0 To bmp.Width - 1
                Dim c = argb(y * bmp.Width + x)
                oscuro(x, y) = ((c >> 16 And 255) + (c >> 8 And 255) + (c And 255)) < 3 * 128
            Next
        Next
        Return oscuro
    End Function

    ''' <summary>From the centroid of the dark pixels, for each angle (counter-clockwise, y up), the
    ''' distance to the farthest dark pixel on that ray and the point it ends at. Nothing when no
    ''' pixel is dark.</summary>
    Private Function RadiosDesdeCentro(ByVal oscuro As Boolean(,), ByVal ancho As Integer, ByVal alto As Integer) As List(Of Tuple(Of Double, PointF))
        Dim sx, sy, n As Double
        For y = 0 To alto - 1
            For x = 0 To ancho - 1
                If oscuro(x, y) Then sx += x : sy += y : n += 1
            Next
        Next
        If n = 0 Then Return Nothing
        Dim cx = sx / n, cy = sy / n
        Dim radios As New List(Of Tuple(Of Double, PointF))
        For k = 0 To NRadios - 1
            Dim angulo = k * 2 * Math.PI / NRadios
            Dim radio = 0.0
            For t = 0.0 To Math.Sqrt(ancho * ancho + alto * alto) Step 0.5
                Dim x = CInt(cx + t * Math.Cos(angulo)), y = CInt(cy - t * Math.Sin(angulo))
                If x < 0 OrElse y < 0 OrElse x >= ancho OrElse y >= alto Then Exit For
                If oscuro(x, y) Then radio = t
            Next
            radios.Add(Tuple.Create(radio, New PointF(CSng(cx + radio * Math.Cos(angulo)), CSng(cy - radio * Math.Sin(angulo)))))
        Next
        Return radios
    End Function
End Module
