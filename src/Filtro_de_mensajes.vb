Partial Public Class FiltroDeMensajes
    Implements IMessageFilter

    'Fichadero de imagenes escaneadas por TWAIN
    Public rutaImagen As String
    Private bmi As BITMAPINFOHEADER 'información de la imagen en bmp
    Private bmprect As Rectangle 'dimensiones de la imagen bmp
    Private dibhand As IntPtr 'puntero a la imagen bmp
    Private bmpptr As IntPtr 'apunta al bmp
    Private pixptr As IntPtr 'apunta al pixel de la imagen bmp

    'parámetros para un control propio con hook a formulario
    Public Const WM_USER As Integer = &H400
    Public Const GWL_WNDPROC = (-4)

    'Evento de finalización del Escaneo
    Private tw As TwainLib.Twain             'objeto Twain
    Public Event finEscaneo(ByVal resultat As Integer)

    <Runtime.InteropServices.DllImport("kernel32.dll", EntryPoint:="GlobalLock", ExactSpelling:=True)> _
    Friend Shared Function GlobalLock(ByVal handle As IntPtr) As IntPtr
    End Function

    <Runtime.InteropServices.DllImport("kernel32.dll", EntryPoint:="GlobalFree", ExactSpelling:=True)> _
    Friend Shared Function GlobalFree(ByVal handle As IntPtr) As IntPtr
    End Function

    'función que obtiene el puntero hacia el siguiente elemento 
    'del bitmap (Dib File Format), si lo hay
    Protected Function GetPixelInfo(ByVal param As IntPtr) As IntPtr
        ' BITMAPINFOHEADER is a class, so PtrToStructure fills this new instance in place.
        bmi = New BITMAPINFOHEADER
        'copiado de la información de cabecera del fichero de imagen
        Runtime.InteropServices.Marshal.PtrToStructure(param, bmi)
        'tamaño de la estructura bitmap
        bmprect.X = 0
        bmprect.Y = 0
        bmprect.Width = bmi.biWidth
        bmprect.Height = bmi.biHeight
        'información sobre el tamaño de la imagen
        If bmi.biSizeImage = 0 Then
            ' Rows are padded to 32-bit boundaries. For example, 100 pixels at 24 bits give
            ' (2400+31) And Not 31 = 2400 bits, which is 300 bytes per row, then multiplied by the
            ' height.
            bmi.biSizeImage = ((((bmi.biWidth * bmi.biBitCount) + 31) And (Not 31)) >> 3) * bmi.biHeight
        End If
        'información sobre la paleta de colores (si la hay)
        ' cálculo de los bloques de 32bits del fichero bmp
        Dim p As Integer = bmi.biClrUsed
        If ((p = 0) AndAlso (bmi.biBitCount <= 8)) Then
            ' When biClrUsed is 0, an image of 8 bits or fewer has a full palette, so 8 bits give
            ' 256 entries.
            p = 1 << bmi.biBitCount
        End If
        ' Pixel data follows the header plus 4 bytes per palette entry. With 8 bits and biSize 40
        ' it starts 1064 bytes past param; with 24 bits and no palette it starts 40 bytes past.
        p = (p * 4) + bmi.biSize + CType(param, Integer)
        Return CType(p, IntPtr)
    End Function

    ''' <summary>
    ''' The filter is removed before finEscaneo is raised, so no more messages reach it while
    ''' handlers run.
    ''' </summary>
    Private Sub EndingScan(ByVal resultat As Integer)
        Application.RemoveMessageFilter(Me)
        'Generar un evento con el resultado
        RaiseEvent finEscaneo(resultat)
    End Sub

    'hook con el formulario
    'seguimiento de los mensajes de windows
    Public Delegate Function miDelegado(ByVal hWnd As Integer, ByVal message As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    Public Function MyWndProc(ByVal hWnd As Integer, ByVal message As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
        ' Messages from WM_USER up go to ProccesMessages and return 0. All other messages go to
        ' the previous window procedure.
        If (message >= WM_USER) Then
            ProccesMessages(hWnd, message, wParam, lParam)
        Else
            MyWndProc = CallWindowProc(OldProc, hWnd, message, wParam, lParam)
        End If
    End Function
    Private Declare Function GetWindowLong Lib "user32" Alias "GetWindowLongA" (ByVal hWnd As Long, ByVal nIndex As Long) As Long

    'Obtener la dirección del procedimiento window proc actual
    Public Function GetMyWndProc(ByVal lWndProc As Long) As Long
        GetMyWndProc = lWndProc
    End Function

    Private oHookForm As frmScanSave        'Se establece un hook sobre el formulario de escaneo
    'Varibales OldProc y NewProc para contener la drección del Procedimiento windows Proc
    Public OldProc As Integer
    Public NewProc As Integer

    Private Declare Function SetWindowLongNET Lib "user32" Alias _
        "SetWindowLongA" (ByVal hWnd As Integer, _
        ByVal nIndex As Integer, _
        ByVal dwNewLong As miDelegado) As Integer

    Private Declare Function SetWindowLongAPI Lib "user32" Alias _
        "SetWindowLongA" (ByVal hWnd As Integer, _
        ByVal nIndex As Integer, _
        ByVal dwNewLong As Integer) As Integer

    Private Declare Function CallWindowProc Lib "user32" Alias "CallWindowProcA" (ByVal lpPrevWndFunc As Integer, _
        ByVal hWnd As Integer, ByVal Msg As Integer, _
        ByVal wParam As Integer, ByVal lParam As Integer) As Integer

    Private Declare Function DefWindowProc Lib "user32" Alias "DefWindowProcA" (ByVal hWnd As Long, _
        ByVal wMsg As Long, _
        ByVal wParam As Long, _
        ByVal lParam As Long) As Long

    ''' <summary>
    ''' Kept in a field so the delegate lives as long as this object, because the window holds only
    ''' a native pointer to it.
    ''' </summary>
    Private varDelegada As New miDelegado(AddressOf MyWndProc)

    ''' <summary>
    ''' Does nothing while a hook is in place, so OldProc never records MyWndProc itself.
    ''' </summary>
    Public Sub HookForm(ByVal direccion As Integer)
        'ninguna opción ¡¡ comprobado que la funcion se llamó!!
        If OldProc <> 0 Then Exit Sub

        OldProc = SetWindowLongNET(direccion, GWL_WNDPROC, varDelegada)
    End Sub

    Public Sub UnHookForm(ByVal direccion As Integer)
        If OldProc <> 0 Then
            SetWindowLongAPI(direccion, GWL_WNDPROC, OldProc)
            ' Reset to 0 so HookForm can hook the window again.
            OldProc = 0
        End If
    End Sub

    Public Sub New()
    End Sub


    Public Sub estableceTwain(ByVal twain As TwainLib.Twain)
        tw = twain
    End Sub

    'Resultado del escaneo que recibe finEscaneo
    Public Enum TW_RESULT
        XferDone = 0
        Cancel = 1
    End Enum

    Public Function PreFilterMessage(ByRef m As Message) As Boolean Implements IMessageFilter.PreFilterMessage
        If m.Msg < WM_USER Then Return False
        Return ProccesMessages(m.HWnd.ToInt32, m.Msg, m.WParam.ToInt32, m.LParam.ToInt32)
    End Function

    ''' <summary>
    ''' Hands the message to TWAIN. True when it was TWAIN's: a finished transfer is saved as a BMP
    ''' at rutaImagen, and a close request from the source is the user's cancel.
    ''' </summary>
    Public Function ProccesMessages(ByVal hWnd As Integer, ByVal message As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Boolean
        Dim m As Message = System.Windows.Forms.Message.Create(New IntPtr(hWnd), message, New IntPtr(wParam), New IntPtr(lParam))
        Select Case tw.PassMessage(m)
            Case TwainLib.TwainCommand.Not
                Return False
            Case TwainLib.TwainCommand.TransferReady
                Dim imagenes As ArrayList = tw.TransferPictures()
                tw.CloseSrc()
                If imagenes.Count > 0 Then GuardaBmp(imagenes(0))
                EndingScan(TW_RESULT.XferDone)
            Case TwainLib.TwainCommand.CloseRequest
                tw.CloseSrc()
                EndingScan(TW_RESULT.Cancel)
        End Select
        Return True
    End Function

    'Escribe la imagen DIB como fichero BMP y libera su memoria
    Private Sub GuardaBmp(ByVal hImagen As IntPtr)
        dibhand = hImagen
        bmpptr = GlobalLock(dibhand)
        pixptr = GetPixelInfo(bmpptr)
        'cabecera y paleta van delante de los pixels
        Dim cabecera As Integer = pixptr.ToInt64 - bmpptr.ToInt64
        Dim dib(cabecera + bmi.biSizeImage - 1) As Byte
        Runtime.InteropServices.Marshal.Copy(bmpptr, dib, 0, dib.Length)
        'BITMAPFILEHEADER: "BM", tamaño del fichero, reservados y posición de los pixels
        Using bw As New IO.BinaryWriter(IO.File.Create(rutaImagen))
            bw.Write(CShort(&H4D42))
            bw.Write(14 + dib.Length)
            bw.Write(0)
            bw.Write(14 + cabecera)
            bw.Write(dib)
        End Using
        GlobalFree(dibhand)
    End Sub

End Class

'estructura bitmap dib file format
'Escala de Grises
'
<Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, pack:=2)> _
Friend Class BITMAPINFOHEADER

    ' Valor       Significado, Comentario
    Public biSize As Integer        'tamaño de la cabecera
    Public biWidth As Integer       'anchura en número de píxeles
    Public biHeight As Integer      'altura en número de píxeles
    Public biPlanes As Short        'número de planos (píxel), 
    '                               habitualmente 1
    Public biBitCount As Short      'número de bits por píxel
    Public biCompression As Integer 'tipo de compresión de la imagen. Habitualmente 3
    ''' <summary>
    ''' GetPixelInfo sets this to a byte count when the header leaves it 0.
    ''' </summary>
    Public biSizeImage As Integer   'tamaño de la imagen en el archivo, en píxeles
    Public biXPelsPerMeter As Integer
    Public biYPelsPerMeter As Integer
    Public biClrUsed As Integer 'entradas de la tabla de color
    Public biClrImportant As Integer 'número de entradas críticas
End Class
