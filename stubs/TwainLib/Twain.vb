' Stand-in for TwainLib, the wrapper of the TWAIN scanner interface: no scanner here, so one
' virtual scanner whose page is the image file named by the environment variable TWAIN_PAGE.
Public Enum TwainCommand
    [Not]
    TransferReady
    CloseRequest
End Enum

Public Class Twain
    ''' <summary>The message Acquire posts; its wParam is the TwainCommand that PassMessage reports.</summary>
    Private Const WM_TWAIN As Integer = &H400 + &H100

    Private _ventana As IntPtr
    ''' <summary>-1 until Init opens the source manager.</summary>
    Public twAppId As Integer = -1

    <Runtime.InteropServices.DllImport("user32.dll")>
    Private Shared Function PostMessage(ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Boolean
    End Function

    Public Sub Init(ByVal hwndp As IntPtr)
        _ventana = hwndp
        twAppId = 0
    End Sub

    ''' <summary>There is only the virtual scanner to choose.</summary>
    Public Sub [Select]()
    End Sub

    ''' <summary>With no page file the user is taken to have cancelled.</summary>
    Public Sub Acquire()
        Dim pagina = Environment.GetEnvironmentVariable("TWAIN_PAGE")
        Dim orden = If(IO.File.Exists(pagina), TwainCommand.TransferReady, TwainCommand.CloseRequest)
        PostMessage(_ventana, WM_TWAIN, New IntPtr(orden), IntPtr.Zero)
    End Sub

    Public Function PassMessage(ByRef m As Message) As TwainCommand
        If m.HWnd <> _ventana OrElse m.Msg <> WM_TWAIN Then Return TwainCommand.Not
        Return CType(m.WParam.ToInt32(), TwainCommand)
    End Function

    ''' <summary>The page as a packed DIB (header, palette, pixels) in global memory.</summary>
    Public Function TransferPictures() As ArrayList
        Dim bmp As New IO.MemoryStream
        Using pagina As New Drawing.Bitmap(Environment.GetEnvironmentVariable("TWAIN_PAGE"))
            pagina.Save(bmp, Drawing.Imaging.ImageFormat.Bmp)
        End Using
        ' A BMP file is its 14-byte file header followed by the packed DIB.
        Dim dib = bmp.ToArray().Skip(14).ToArray()
        Dim memoria = Runtime.InteropServices.Marshal.AllocHGlobal(dib.Length)
        Runtime.InteropServices.Marshal.Copy(dib, 0, memoria, dib.Length)
        Return New ArrayList From {memoria}
    End Function

    Public Sub CloseSrc()
    End Sub
End Class
