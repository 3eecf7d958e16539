' The result form.
Public Class MostrarResultadoTests
    <Fact>
    Public Sub LaVistaPreviaQueNoCargaQuedaVaciaYAceptarCierra()
        Dim ruta = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".BMP")
        Using bmp As New Bitmap(30, 20)
            bmp.Save(ruta, Imaging.ImageFormat.Bmp)
        End Using
        Dim frm As New frmMostrarResultado
        frm.Preview = ruta
        Assert.Equal(ruta, frm.Preview)
        frm.Preview = ruta & ".falta"
        Assert.Equal("", frm.Preview)
        ' The image that the failed load replaced is gone, so painting must not reach it.
        Using pintura As New Bitmap(frm.pctbPreview.Width, frm.pctbPreview.Height)
            frm.pctbPreview.DrawToBitmap(pintura, frm.pctbPreview.ClientRectangle)
        End Using
        frm.Show()
        frm.btnAceptar.PerformClick()
        Assert.True(frm.IsDisposed)
    End Sub
End Class
