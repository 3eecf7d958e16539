' The eye picker's rules, on the form as the program shows it.
Public Class SeleccionarOjoTests
    ''' <summary>
    ''' Writes a blank bitmap of the given size as a JPEG under a new GUID name in the temp folder,
    ''' so each test gets its own page files.
    ''' </summary>
    Private Function Pagina(ByVal ancho As Integer, ByVal alto As Integer) As String
        Dim ruta = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".adaptada.jpg")
        Using bmp As New Bitmap(ancho, alto)
            bmp.Save(ruta, Imaging.ImageFormat.Jpeg)
        End Using
        Return ruta
    End Function

    ''' <summary>
    ''' The pages are set before Show; DoEvents and Refresh then process the pending messages and
    ''' repaint, so the first page is shown before the test clicks anything.
    ''' </summary>
    Private Function Muestra(ParamArray paginas() As String) As frmSeleccionarOjo
        Dim frm As New frmSeleccionarOjo
        frm.matrizImagenes = paginas
        frm.Show()
        Application.DoEvents()
        frm.Refresh()
        Return frm
    End Function

    ''' <summary>Clicks the preview at a percentage of a page of that width:height fitted into it.</summary>
    Private Sub Clic(ByVal frm As frmSeleccionarOjo, ByVal proporcion As Double, ByVal porcX As Double, ByVal porcY As Double)
        ' The fitted width is the box width or, if smaller, the box height times the width:height
        ' ratio. For example, a 400x300 box and ratio 2 give min(400, 600) = 400 wide and 200
        ' high, so 25%, 50% lands at (100, 100). OnMouseClick is protected, so it is reached
        ' through reflection.
        Dim ancho = Math.Min(frm.PctBoxPreview.Width, proporcion * frm.PctBoxPreview.Height)
        GetType(Control).GetMethod("OnMouseClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance) _
            .Invoke(frm.PctBoxPreview, {New MouseEventArgs(MouseButtons.Left, 1, CInt(ancho * porcX / 100), CInt(ancho / proporcion * porcY / 100), 0)})
    End Sub

    ''' <summary>
    ''' Half a percentage point either way absorbs the CInt rounding of the click position in Clic.
    ''' </summary>
    Private Sub AssertPunto(ByVal porcX As Double, ByVal porcY As Double, ByVal punto As PointF)
        Assert.InRange(punto.X, porcX - 0.5, porcX + 0.5)
        Assert.InRange(punto.Y, porcY - 0.5, porcY + 0.5)
    End Sub

    <Fact>
    Public Sub LasPaginasAvanzanEnCirculoYNoRetrocedenDeLaPrimera()
        ' Ratio 2 for uno (200x100) and 0.5 for dos (100x200).
        Dim uno = Pagina(200, 100), dos = Pagina(100, 200)
        Using frm = Muestra(uno, dos)
            ' On the first page, minus stays there; from the last page, plus wraps back to the
            ' first.
            frm.btnMenos.PerformClick()
            Assert.Equal(uno, frm.ficheroSeleccionado)
            frm.btnMas.PerformClick()
            Assert.Equal(dos, frm.ficheroSeleccionado)
            Assert.Equal("002 / 002", frm.lblCantidad.Text)
            ' The page shown is the new one: points are taken on its own fitted rectangle.
            Application.DoEvents()
            ' Clicks record points only after btnForzarRombos; the next test shows a click before
            ' it leaves rombos Nothing.
            frm.btnForzarRombos.PerformClick()
            Clic(frm, 0.5, 50, 50)
            AssertPunto(50, 50, frm.rombos(0))
            frm.btnMas.PerformClick()
            Assert.Equal(uno, frm.ficheroSeleccionado)
            Assert.Equal("001 / 002", frm.lblCantidad.Text)
        End Using
    End Sub

    <Fact>
    Public Sub LosBotonesDelOjoLoEligen()
        ' A fresh form for each button, so the second choice isn't made on a form that already has
        ' an eye.
        Using frm = Muestra(Pagina(40, 30))
            frm.btnIzquierdo.PerformClick()
            Assert.Equal("I", frm.ojo)
        End Using
        Using frm = Muestra(Pagina(40, 30))
            frm.btnDerecho.PerformClick()
            Assert.Equal("D", frm.ojo)
        End Using
    End Sub

    <Fact>
    Public Sub LosRombosSeGuardanEnPorcentajeDelRectanguloAjustadoYElQuintoSustituyeAlPrimero()
        Using frm = Muestra(Pagina(200, 100))
            Clic(frm, 2, 25, 50)
            Assert.Null(frm.rombos)
            frm.btnForzarRombos.PerformClick()
            Clic(frm, 2, 25, 50)
            Clic(frm, 2, 50, 50)
            Clic(frm, 2, 75, 50)
            Clic(frm, 2, 25, 90)
            AssertPunto(25, 50, frm.rombos(0))
            AssertPunto(25, 90, frm.rombos(3))
            ' Five clicks: the fifth replaces index 0, and index 1 keeps the second point.
            Clic(frm, 2, 75, 90)
            AssertPunto(75, 90, frm.rombos(0))
            AssertPunto(50, 50, frm.rombos(1))

            ' After btnBorrarRombos, a click leaves every point empty.
            frm.btnBorrarRombos.PerformClick()
            Clic(frm, 2, 25, 50)
            Assert.All(frm.rombos, Sub(p) Assert.Equal(PointF.Empty, p))
        End Using
    End Sub

    <Fact>
    Public Sub GuardarImagenSustituyeElFicheroConfirmado()
        ' destino already exists, so saving over it asks for confirmation.
        Dim original = Pagina(60, 40), destino = Pagina(10, 10)
        Using frm = Muestra(original)
            ' The name of an existing file, as typed in the dialog; then Save, and OK to overwrite it.
            frm.SaveFileDialog1.FileName = destino
            ' Every 300 ms, the default button of each other open form is clicked while the save
            ' runs modally. This accepts the save dialog and then the overwrite prompt.
            ' BeginInvoke queues each click on the form's own thread.
            Dim responde As New Timer With {.Interval = 300}
            AddHandler responde.Tick, Sub()
                                          For Each f In Application.OpenForms.OfType(Of Form).Where(Function(d) d IsNot frm).ToList()
                                              f.BeginInvoke(New MethodInvoker(AddressOf f.AcceptButton.PerformClick))
                                          Next
                                      End Sub
            responde.Start()
            frm.btnGuardarImagen.PerformClick()
            responde.Stop()
        End Using
        ' The saved file must be a byte-for-byte copy of the shown page.
        Assert.Equal(IO.File.ReadAllBytes(original), IO.File.ReadAllBytes(destino))
    End Sub

    <Fact>
    Public Sub RotarGiraLaPaginaMostradaNoventaGrados()
        Dim ancha = Pagina(60, 40)
        Using frm = Muestra(ancha)
            frm.btnRotar.PerformClick()
            Assert.Equal(ancha, frm.ficheroSeleccionado)
        End Using
        ' The file is read after the form is disposed: the 60x40 page must now be 40x60 on disk,
        ' under the same path.
        Using girada = Image.FromFile(ancha)
            Assert.Equal(New Size(40, 60), girada.Size)
        End Using
    End Sub
End Class
