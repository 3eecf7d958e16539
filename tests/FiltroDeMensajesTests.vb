' The scan's messages through the filter. Under Mono the hook (user32) and GlobalLock
' (kernel32) can't run, so only the source's close request, the user's cancel, is run here.
Public Class FiltroDeMensajesTests
    ''' <summary>The message the TwainLib stand-in posts, its wParam the command.</summary>
    Private Const WM_TWAIN As Integer = FiltroDeMensajes.WM_USER + &H100

    <Fact>
    Public Sub ElCierreDeLaFuenteTerminaElEscaneoComoCancelado()
        Dim ventana As New IntPtr(7)
        Dim tw As New TwainLib.Twain
        tw.Init(ventana)
        Dim filtro As New FiltroDeMensajes
        filtro.estableceTwain(tw)
        Dim resultado As Integer = -1
        AddHandler filtro.finEscaneo, Sub(r) resultado = r

        Assert.False(filtro.PreFilterMessage(Message.Create(ventana, &H10, IntPtr.Zero, IntPtr.Zero)))
        Assert.False(filtro.PreFilterMessage(Message.Create(ventana, WM_TWAIN + 1, IntPtr.Zero, IntPtr.Zero)))
        Assert.Equal(-1, resultado)
        Assert.True(filtro.PreFilterMessage(Message.Create(ventana, WM_TWAIN, New IntPtr(TwainLib.TwainCommand.CloseRequest), IntPtr.Zero)))
        Assert.Equal(FiltroDeMensajes.TW_RESULT.Cancel, CType(resultado, FiltroDeMensajes.TW_RESULT))
    End Sub
End Class
