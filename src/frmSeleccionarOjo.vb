' Shows a series of image files one at a time so the user can pick the right ("D") or left ("I")
' eye, and can also rotate, save a copy or mark points on the current picture. Setting
' matrizImagenes and then indexImage goes through Preview, which loads the file into imagen and
' invalidates the form. The form's Paint calls actualizaPctb, which scales imagen into the
' PictureBox, records the fitted rectangle and draws the marks from _rombos over it. Those marks
' are kept as percentages of that rectangle, so they follow the image when the box size changes.
' The caller reads ojo after the form closes.
Partial Public Class frmSeleccionarOjo

    Private _indexImage As Integer = 0
    Public Property VisualizarResultado() As Boolean
        Get
            Return chkVisualizarResultado.Checked
        End Get
        Set(ByVal value As Boolean)
            chkVisualizarResultado.Checked = value
        End Set
    End Property
    ''' <summary>
    ''' Counter that makes each temporary rotation file name different for this form instance:
    ''' Rot0.jpg, Rot1.jpg and so on.
    ''' </summary>
    Private _nRot As Int64 = 0
    ''' <summary>
    ''' Four mark positions, each stored as a percentage of _rectanguloQueAjusta rather than in
    ''' pixels.
    ''' </summary>
    Private _rombos As System.Drawing.PointF()
    Public ReadOnly Property rombos() As System.Drawing.PointF()
        Get
            Return _rombos
        End Get
    End Property
    ''' <summary>
    ''' Slot that the next click writes to; it cycles from 0 to 3, so a fifth click replaces the
    ''' first mark.
    ''' </summary>
    Private _nextRombo As Integer = 0
    Private _posicionarRombosEnabled As Boolean = False
    ''' <summary>
    ''' Area that actualizaPctb last drew the image into, at (0,0). posicionarRombo and
    ''' redibujaRombos both convert with it, so it must be set before clicks are taken.
    ''' </summary>
    Private _rectanguloQueAjusta As Rectangle
    Private _matrizImagenes() As String
    ''' <summary>
    ''' Keeps "D" if the form is closed without either eye button.
    ''' </summary>
    Private _ojo As String = "D"
    Private _rutaBackGroundImage As String
    Public Property indexImage() As Integer
        Get
            Return _indexImage
        End Get
        Set(ByVal value As Integer)
            ' Negative values are clamped rather than wrapped, so btnMenos at the first image
            ' stays there.
            If value < 0 Then
                value = 0
            End If
            Dim TotalImagenes = matrizImagenes.Count
            ' Values past the end wrap forward: with 5 images, setting 5 gives 0, and the label
            ' reads "001 / 005".
            _indexImage = value Mod TotalImagenes
            lblCantidad.Text = Format(_indexImage + 1, "000") & " / " & Format(TotalImagenes, "000")
            Preview = _matrizImagenes(_indexImage)
        End Set
    End Property
    Public ReadOnly Property ficheroSeleccionado() As String
        Get
            Return _rutaBackGroundImage
        End Get
    End Property
    Public Property matrizImagenes() As String()
        Get
            Return _matrizImagenes
        End Get
        Set(ByVal value As String())
            _matrizImagenes = value
            Dim count As Integer = value.Count
            ' An empty array is stored without loading anything.
            If (count > 0) Then
                Preview = value(0)
                indexImage = 0
            End If
        End Set
    End Property
    Public ReadOnly Property ojo() As String
        Get
            Return _ojo
        End Get
    End Property
    Public Property Preview() As String
        Get
            Return _rutaBackGroundImage
        End Get
        Set(ByVal value As String)
            ' The previous image is disposed before loading so its file is not left locked. If the
            ' load then fails, no image is drawn.
            _rutaBackGroundImage = value
            If (Not (imagen Is Nothing)) Then
                imagen.Dispose()
                imagen = Nothing
            End If
            imagen = Image.FromFile(_rutaBackGroundImage)
            ' The form's Paint draws the new image into the preview.
            Me.Invalidate()
        End Set
    End Property
    ''' <summary>
    ''' Stores the choice and closes; the caller reads it through ojo.
    ''' </summary>
    Private Sub btnDerecho_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDerecho.Click
        _ojo = "D"
        Me.Close()
    End Sub

    Private Sub btnIzquierdo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnIzquierdo.Click
        _ojo = "I"
        Me.Close()
    End Sub

    Private Sub frmSeleccionarOjo_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Keeps the selection form above other windows each time it gains focus.
        Me.TopMost = True
    End Sub
    Dim imagen As Image
    ''' <summary>
    ''' Releases the last loaded image and its lock on the file.
    ''' </summary>
    Private Sub frmSeleccionarOjo_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        If imagen IsNot Nothing Then
            imagen.Dispose()
        End If
    End Sub


    Private Sub btnGuardarImagen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGuardarImagen.Click
        Try
            SaveFileDialog1.AddExtension = True
            SaveFileDialog1.DefaultExt = ".jpg"
            SaveFileDialog1.Filter = "Imagen jpg|*.jpg"
            ' The dialog has already asked before an existing file is overwritten.
            If SaveFileDialog1.ShowDialog() = DialogResult.OK And SaveFileDialog1.FileName <> "" Then
                ' Copies the file bytes unchanged, so the saved .jpg matches the current file on
                ' disk, including any rotation already applied.
                System.IO.File.Copy(_rutaBackGroundImage, SaveFileDialog1.FileName, True)
            End If
        Catch ex As Exception
            MsgBox("Error al copiar la imagen" & vbCrLf & ex.Message, MsgBoxStyle.Critical, "Error :-(")

        End Try
    End Sub


    Private Sub btnMas_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMas.Click
        indexImage += 1
    End Sub

    Private Sub btnMenos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMenos.Click
        indexImage -= 1
    End Sub

    Private Sub SaveFileDialog1_FileOk(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles SaveFileDialog1.FileOk

    End Sub

    Private Sub btnRotar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRotar.Click
        Dim Ok As String
        Dim fusuorig As String
        Dim fdest As String
        Dim obj As Object

        Ok = ""

        ' Rotating resets all four marks and turns off placement, because their percentages would
        ' no longer match the turned picture.
        forzarRombos()
        _posicionarRombosEnabled = False

        If Trim(_rutaBackGroundImage) <> "" Then
            fusuorig = _rutaBackGroundImage
            ' The rotated result is written to the temp folder first, since the original is still
            ' open through imagen.
            fdest = IO.Path.Combine(IO.Path.GetTempPath, "Rot" & _nRot & ".jpg")
            _nRot += 1
            Try


                obj = CreateObject("ImageMagickObject.MagickImage.1")
                ' Uses ImageMagick through its COM object to turn the image 90 degrees and write
                ' it at JPEG quality 90; if the object cannot be created or convert throws, the
                ' user is told and nothing is changed.
                Ok = obj.convert("-rotate", 90, "-quality", 90, fusuorig, fdest)

            Catch ex As Exception

                MsgBox(ex.Message, MsgBoxStyle.Critical, "Error grave al intentar rotar la imagen:")
                Exit Sub
            Finally
                obj = Nothing
            End Try
            Try
                ' Image.FromFile keeps its file locked until disposed. Loading fdest first frees
                ' the original so it can be replaced, and loading the original again frees fdest
                ' so it can be deleted. On a failure the original, kept whole, is shown again.
                Preview = fdest
                System.IO.File.Copy(fdest, fusuorig, True)
                Preview = fusuorig
                System.IO.File.Delete(fdest)
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Critical, "Error grave al intentar rotar la imagen:")
                Preview = fusuorig
            End Try
            PctBoxPreview.Refresh()
            actualizaPctb()
        End If
    End Sub
    ''' <summary>
    ''' Turns a click in PictureBox pixels into percentages of the fitted image. With a 400x300
    ''' rectangle, a click at (100,150) stores (25,50). Clicks are ignored until forzarRombos
    ''' enables placement.
    ''' </summary>
    Private Sub posicionarRombo(ByVal X As Double, ByVal Y As Double)
        Dim porcX, porcY As Double
        If (_posicionarRombosEnabled) Then
            porcX = (100 * X) / _rectanguloQueAjusta.Width
            porcY = (100 * Y) / _rectanguloQueAjusta.Height
            _rombos(_nextRombo).X = porcX
            _rombos(_nextRombo).Y = porcY
            _nextRombo = (_nextRombo + 1) Mod 4
            actualizaPctb()
        End If
    End Sub

    ''' <summary>
    ''' Draws each mark as a 30-pixel circle with four short crosshair lines, starting a quarter
    ''' radius from the centre, converting the percentages back to pixels.
    ''' </summary>
    Private Sub redibujaRombos()
        Dim g As Graphics = Me.PctBoxPreview.CreateGraphics
        Dim tr As Integer
        Dim Px, Py As Double
        tr = 30
        If (_posicionarRombosEnabled) Then
            For Each Pt As PointF In _rombos
                ' A point with either coordinate at zero counts as unset and is not drawn.
                If (Not (Pt.X = 0)) And (Not (Pt.Y = 0)) Then
                    Px = (Pt.X * _rectanguloQueAjusta.Width) / 100
                    Py = (Pt.Y * _rectanguloQueAjusta.Height) / 100
                    Call g.DrawEllipse(System.Drawing.Pens.Blue, CInt(Px - (tr / 2)), CInt(Py - (tr / 2)), tr, tr)
                    Call g.DrawLine(System.Drawing.Pens.Blue, CSng(Px), CSng(Py - (tr / 4)), CSng(Px), CSng(Py - (tr)))
                    Call g.DrawLine(System.Drawing.Pens.Blue, CSng(Px), CSng(Py + (tr / 4)), CSng(Px), CSng(Py + (tr)))
                    Call g.DrawLine(System.Drawing.Pens.Blue, CSng(Px - (tr / 4)), CSng(Py), CSng(Px - (tr)), CSng(Py))
                    Call g.DrawLine(System.Drawing.Pens.Blue, CSng(Px + (tr / 4)), CSng(Py), CSng(Px + (tr)), CSng(Py))
                End If
            Next
        End If
        g.Dispose()
    End Sub

    Private Sub PctBoxPreview_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PctBoxPreview.MouseClick
        posicionarRombo(e.X, e.Y)
    End Sub

    Private Sub btnForzarRombos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnForzarRombos.Click
        forzarRombos()
    End Sub
    Private Sub forzarRombos()
        ' A new array starts with all four points at (0,0), which redibujaRombos treats as empty.
        _rombos = New Drawing.PointF(3) {}
        _posicionarRombosEnabled = True
        For Each pt In _rombos
            pt.X = 0
            pt.Y = 0
        Next
        _nextRombo = 0
    End Sub

    'Dibuja la imagen ajustada a PctBoxPreview desde la esquina superior izquierda, y los rombos encima
    Private Sub actualizaPctb()
        If imagen Is Nothing Then Exit Sub
        ' The PictureBox paints what it has pending first, or that paint would wipe this drawing.
        PctBoxPreview.Update()
        ' The smaller ratio fits the whole image and keeps its aspect. A 400x300 box and a
        ' 1600x900 image give min(0.25, 0.333) = 0.25, so the rectangle is 400x225.
        Dim escala As Double = Math.Min(PctBoxPreview.Width / imagen.Width, PctBoxPreview.Height / imagen.Height)
        _rectanguloQueAjusta = New Rectangle(0, 0, CInt(imagen.Width * escala), CInt(imagen.Height * escala))
        Using g As Graphics = PctBoxPreview.CreateGraphics
            g.Clear(PctBoxPreview.BackColor)
            g.DrawImage(imagen, _rectanguloQueAjusta)
        End Using
        redibujaRombos()
    End Sub

    ''' <summary>
    ''' The PictureBox is drawn on directly rather than through its Image, so the picture and marks
    ''' are redrawn on every paint of the form.
    ''' </summary>
    Private Sub frmSeleccionarOjo_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        actualizaPctb()
    End Sub

    ''' <summary>
    ''' Clears the marks, turns off placement and redraws, so only the image remains.
    ''' </summary>
    Private Sub btnBorrarRombos_Click(sender As System.Object, e As System.EventArgs) Handles btnBorrarRombos.Click
        forzarRombos()
        _posicionarRombosEnabled = False
        actualizaPctb()
    End Sub
End Class
