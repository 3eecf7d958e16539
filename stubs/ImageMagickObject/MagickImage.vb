' Stand-in for ImageMagick's COM object (ProgId ImageMagickObject.MagickImage.1), which this
' machine can't have: convert hands its arguments on to Debian's ImageMagick convert.
<Runtime.InteropServices.ProgId("ImageMagickObject.MagickImage.1")>
Public Class MagickImage

    ''' <summary>Runs convert with one argument each and returns what it prints; a failure raises
    ''' an exception with ImageMagick's message.</summary>
    Public Function convert(ParamArray argumentos() As Object) As String
        ' Each argument in single quotes, so Mono hands it on whole, backslashes included.
        Dim linea = String.Join(" ", argumentos.Select(Function(a) "'" & CStr(a).Replace("'", "'\''") & "'"))
        Dim info As New ProcessStartInfo("/usr/bin/convert", linea) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        Using proceso = Process.Start(info)
            Dim errores = proceso.StandardError.ReadToEndAsync()
            Dim salida = proceso.StandardOutput.ReadToEnd()
            proceso.WaitForExit()
            If proceso.ExitCode <> 0 Then Throw New Exception(errores.Result)
            Return salida
        End Using
    End Function
End Class
