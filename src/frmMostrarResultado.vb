''' <summary>
''' Shows an image as a zoomed background of a picture box, with a result text in a label, and
''' closes when the accept button is clicked. Setting Preview disposes the current background image
''' before loading the new file. The form's Disposed handler releases whichever image is showing at
''' that point.
''' </summary>
Public Class frmMostrarResultado

    Private _rutaBackGroundImage As String

    Public Property Preview() As String
        Get
            Return _rutaBackGroundImage
        End Get
        Set(ByVal value As String)
            _rutaBackGroundImage = value
            ' Disposing the old image first also releases the lock that Image.FromFile holds on
            ' its file until the image is disposed.
            If pctbPreview.BackgroundImage IsNot Nothing Then pctbPreview.BackgroundImage.Dispose()
            pctbPreview.BackgroundImageLayout = ImageLayout.Zoom
            Try
                pctbPreview.BackgroundImage = Image.FromFile(_rutaBackGroundImage)
            Catch ex As Exception
                ' A file that cannot be loaded leaves Preview reading back as an empty string, and
                ' no image, since the previous one is already disposed.
                _rutaBackGroundImage = ""
                pctbPreview.BackgroundImage = Nothing
            End Try
        End Set
    End Property

    Public Property textoResultado() As String
        Get
            ' The label's text is the only store for this property; no separate copy is kept.
            Return lblResultadoProceso.Text
        End Get
        Set(ByVal value As String)
            lblResultadoProceso.Text = value
        End Set
    End Property

    Private Sub frmMostrarResultado_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        If (pctbPreview.BackgroundImage IsNot Nothing) Then
            pctbPreview.BackgroundImage.Dispose()
        End If
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Me.Close()
    End Sub
End Class
