' -ff: an image file through ObtenerFormaDesdeFicheroImagen, the picker answered with
' Izquierdo, against the shape service stand-in that the test command starts.
' Forms of one test must not meet another's, so tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class FormaDesdeFicheroTests
    Private Const ResultTxt As String = "c:\precal\result.txt"

    Private Function Procesa(ByVal dibujo As Action(Of Graphics), ByRef ruta As String) As String
        ruta = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".png")
        ' 1200x1000 is the 1.2 Mpixel that the conversion keeps, so sizes stay as drawn.
        Using bmp As New Bitmap(1200, 1000), g = Graphics.FromImage(bmp)
            g.Clear(Color.White)
            dibujo(g)
            bmp.Save(ruta, Imaging.ImageFormat.Png)
        End Using
        ' New would read this process's command line and start scanning.
        Dim frm = CType(Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(frmScanSave)), frmScanSave)
        GC.SuppressFinalize(frm)
        Dim respuesta As New Timer With {.Interval = 200}
        AddHandler respuesta.Tick, Sub()
                                       For Each ojo In Application.OpenForms.OfType(Of frmSeleccionarOjo).ToList()
                                           ojo.btnIzquierdo.PerformClick()
                                       Next
                                   End Sub
        respuesta.Start()
        frm.ObtenerFormaDesdeFicheroImagen(ruta, ruta & "_OUT_")
        respuesta.Stop()
        Return CStr(GetType(frmScanSave).GetField("resultValue", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(frm))
    End Function

    <Fact>
    Public Sub UnaElipseDaLaTablaDeSusRadiosYLaVistaPrevia()
        Dim ruta As String = Nothing
        Dim resultado = Procesa(Sub(g) g.FillEllipse(Brushes.Black, 300, 300, 600, 400), ruta)

        Assert.Equal("EXITO", resultado)
        Dim filas = IO.File.ReadAllLines(ResultTxt)
        Assert.Equal("THETA: R: X: Y:", filas(0))
        Assert.Equal(361, filas.Length)
        For Each fila In filas.Skip(1)
            Dim v = fila.Split(" "c).Select(Function(t) Double.Parse(t, Globalization.CultureInfo.InvariantCulture)).ToArray()
            Dim theta = v(0) * Math.PI / 180
            ' Semi-axes 300 across and 200 down.
            Dim esperado = 300 * 200 / Math.Sqrt((200 * Math.Cos(theta)) ^ 2 + (300 * Math.Sin(theta)) ^ 2)
            Assert.InRange(v(1), esperado - 3, esperado + 3)
            Assert.InRange(v(2), v(1) * Math.Sin(theta) - 0.01, v(1) * Math.Sin(theta) + 0.01)
            Assert.InRange(v(3), v(1) * Math.Cos(theta) - 0.01, v(1) * Math.Cos(theta) + 0.01)
        Next
        Using vista = Image.FromFile(ruta & "_OUT_.BMP")
            Assert.Equal(New Size(1200, 1000), vista.Size)
        End Using
    End Sub

    <Fact>
    Public Sub UnaImagenSinFormaDaElErrorDelServicioYNingunaTabla()
        Dim ruta As String = Nothing
        Dim resultado = Procesa(Sub(g) g.FillRectangle(Brushes.LightGray, 10, 10, 50, 50), ruta)

        Assert.StartsWith("ERROR", resultado)
        Assert.Equal("", IO.File.ReadAllText(ResultTxt))
    End Sub
End Class
