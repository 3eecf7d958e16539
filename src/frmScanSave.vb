''' <summary>
''' Gets a frame-shape image either from a TWAIN scanner or from a file picked on disk, steered by
''' command-line switches read in the constructor. In scan mode the constructor starts acquisition,
''' and control comes back later through the filter's finEscaneo event. That handler either
''' downsizes and gzips the scanned image to the output path or, with -ff, sends it down the shape
''' path. The shape path converts the image with ImageMagick, lets the user pick a page and a lens
''' side, and sends the gzip as Base64 to a web service, turning the reply into a BMP preview and a
''' text table. XMLresult is shared state: parameters are appended at start, then one Result element
''' and the closing tag, and it is written to disk as ASCII.
''' </summary>
Public Class frmScanSave
    Dim tw As TwainLib.Twain 'objeto TWAIN para escaneo de imagen
    WithEvents filtro As FiltroDeMensajes 'filtro de mensajes de escaneo bloqueante

    'Rutas de trabajo general:
    Dim rutaImagenTemporal As String = System.IO.Path.Combine(Application.StartupPath, "borrame.bmp") 'ruta del fichero temporal que contiene la imagen capturada desde el escaner antes de compresión
    ''' <summary>
    ''' Each *Default flag stays True while its value comes from the field initialiser and turns
    ''' False when the matching switch is parsed; it becomes the default attribute of that parameter
    ''' in the XML.
    ''' </summary>
    Dim rtDefault As Boolean = True
    Dim rsDefault As Boolean = True
    Dim resDefault As Boolean = True
    Dim sbDefault As Boolean = True
    Dim snDefault As Boolean = True
    Dim modoSAPDefault As Boolean = False
    Dim modoFfDefault As Boolean = False
    ''' <summary>
    ''' Lens position set with -fo, trimmed, and written as PosicionLente in the params block only
    ''' when it is not blank.
    ''' </summary>
    Dim forzadoOjo As String = ""
    ''' <summary>
    ''' Set by -ss: tw.Select is called whatever twAppId holds, and iniciarEscaneo then skips
    ''' Acquire.
    ''' </summary>
    Dim forceSelectScanner As Boolean = False
    ''' <summary>
    ''' Until -rt or -rs override them, the temporary path and the output path both name the same
    ''' borrame.bmp beside the executable.
    ''' </summary>
    Dim rutaImagenSalida As String = System.IO.Path.Combine(Application.StartupPath, "borrame.bmp")

    ''' <summary>
    ''' Derived in the constructor as rutaImagenSalida plus ".xml", e.g. "C:\out\scan" gives
    ''' "C:\out\scan.xml".
    ''' </summary>
    Dim rutaXMLSalida As String 'ruta de resultado XML en caso de estar solicitado generar XML
    Dim argumentoLineaComandos() As String 'Argumentos de entrada
    Dim configurationXMLPath As String 'obtención del path actual de la configuración de software
    ''' <summary>
    ''' Set once the transferred image is being compressed, so a Cancel that arrives afterwards
    ''' neither appends a second Result element nor closes the form.
    ''' </summary>
    Dim guardandoImagen As Boolean = False 'flag que indica que se está guardando la imagen desde el escaner con el API TWAIN.
    Dim fromfile As Boolean = False 'flag que indica que se quiere generar la imagen a partir de un fichero en el disco duro.
    Dim modoSAP As Boolean = False
    ''' <summary>
    ''' Pixel area handed to ImageMagick's -adaptive-resize as "@" &amp; value, keeping the aspect
    ''' ratio. With the default 1400000, a 3000x2000 image (6,000,000 pixels) comes out at about
    ''' 1449x966.
    ''' </summary>
    Dim resolucion As Integer = 1400000
    Dim SaturacionNegros As String = "40%"
    Dim SaturacionBlancos As String = "90%"
    ''' <summary>
    ''' Set from the page/eye selection form; together with resultValue it decides whether
    ''' frmMostrarResultado is shown.
    ''' </summary>
    Dim _visualizarResultado As Boolean = False
    ''' <summary>
    ''' Set from the Resultado element by leerFicheroFormaXML; callers treat anything other than
    ''' "EXITO" (in any case) as failure.
    ''' </summary>
    Dim resultValue As String = ""
    ''' <summary>Contendrá un XML con el resumen de la aplicación</summary>
    Dim XMLresult As New System.Text.StringBuilder("<ScanSend>" & vbCrLf)

#Region "INICIO"

    ''' <summary>
    ''' All work starts here. The constructor parses the switches and builds the params block. It
    ''' then either processes a chosen file and ends the process through finaliza, or starts
    ''' scanning and leaves the rest to finEscaneo.
    ''' </summary>
    Public Sub New()
        Dim colorTexto As Color
        Dim colorFondo As Color
        Dim panelcolor As Color
        Dim rutaSource As String = ""

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Inicializaciones después de la llamada a InitializeComponent()
        colorFondo = Color.FromArgb(255, 248, 251, 246)
        panelcolor = Color.FromArgb(255, 244, 252, 237)
        colorTexto = Color.FromArgb(255, 70, 155, 25)
        Me.BackColor = panelcolor
        lblMain.BackColor = panelcolor
        lblMain.ForeColor = colorTexto

        'Lectura de parámetros de entrada
        Dim i As Integer
        ' Index 0 is the executable path and matches no switch. Each value switch takes the next
        ' argument, which is itself checked as a switch on the next pass. A value switch given
        ' last reads past the array and throws into the Catch below, leaving the params block
        ' unfinished and rutaXMLSalida unset.
        argumentoLineaComandos = Environment.GetCommandLineArgs()
        Try
            Dim cadArg As String
            For i = 0 To argumentoLineaComandos.Length - 1
                cadArg = argumentoLineaComandos(i)
                If cadArg = "-rt" Then
                    rutaImagenTemporal = argumentoLineaComandos(i + 1)
                    rtDefault = False
                ElseIf cadArg = "-rs" Then
                    rutaImagenSalida = argumentoLineaComandos(i + 1)
                    rsDefault = False
                ElseIf cadArg = "-sb" Then
                    SaturacionBlancos = argumentoLineaComandos(i + 1)
                    sbDefault = False
                ElseIf cadArg = "-sn" Then
                    SaturacionNegros = argumentoLineaComandos(i + 1)
                    snDefault = False
                ElseIf cadArg = "-res" Then
                    ' Implicit string-to-Integer conversion; a non-numeric value throws into the
                    ' same Catch.
                    resolucion = argumentoLineaComandos(i + 1)
                    resDefault = False
                ElseIf cadArg = "-ss" Then
                    forceSelectScanner = True
                ElseIf cadArg = "-fo" Then
                    forzadoOjo = Trim(argumentoLineaComandos(i + 1))
                ElseIf cadArg = "-modoSAP" Then
                    modoSAPDefault = False
                    modoSAP = True
                ElseIf cadArg = "-ff" Then
                    fromfile = True
                    modoFfDefault = False
                End If
            Next

            rutaXMLSalida = rutaImagenSalida & ".xml"

            'CONSTRUCCIÓN DE XML DE ENTRADA:
            XMLresult.Append("<params>" & vbCrLf)
            ' Each value sits inside literal quote characters in the element text, e.g. <rt
            ' default="True">"C:\app\borrame.bmp"</rt>.
            XMLresult.Append(vbTab & "<rt default=""" & rtDefault.ToString & """>""" & rutaImagenTemporal & """</rt>" & vbCrLf)
            XMLresult.Append(vbTab & "<rs default=""" & rsDefault.ToString & """>""" & rutaImagenSalida & """</rs>" & vbCrLf)
            XMLresult.Append(vbTab & "<sb default=""" & sbDefault.ToString & """>""" & SaturacionBlancos & """</sb>" & vbCrLf)
            XMLresult.Append(vbTab & "<sn default=""" & snDefault.ToString & """>""" & SaturacionNegros & """</sn>" & vbCrLf)
            XMLresult.Append(vbTab & "<res default=""" & resDefault.ToString & """>""" & resolucion & """</res>" & vbCrLf)
            XMLresult.Append(vbTab & "<modoSAP default=""" & modoSAPDefault.ToString & """>""" & modoSAP.ToString & """</modoSAP>" & vbCrLf)
            XMLresult.Append(vbTab & "<ff default=""" & modoFfDefault.ToString & """>""" & fromfile.ToString & """</ff>" & vbCrLf)
            If Trim(forzadoOjo) <> "" Then
                XMLresult.Append(vbTab & "<PosicionLente>""" & forzadoOjo & """</PosicionLente>" & vbCrLf)
            End If
            XMLresult.Append("</params>" & vbCrLf)
        Catch
            MsgBox("Error grave.")
        End Try


        ' If no file is chosen, the user can fall back to scanning while fromfile stays True, so
        ' finEscaneo later sends the scanned image through the shape path as well.
        If fromfile = True Then
            lblMain.Text = "Selecting image file ..."

            'Procedimiento de obtención de imagen del fichero de disco duro y generación de fichero
            With OpenFileDialog1
                .FileName = ""
                .Filter = "Frame shape files (*.bmp;*.jpg;*.png;*.pdf;*.tif)|*.bmp;*.jpg;*.png;*.pdf;*.tif"

                Try
                    rutaSource = ""
                    .ShowDialog()
                    ' FileName was cleared before ShowDialog, so cancelling leaves rutaSource
                    ' empty and leads to the scan prompt below.
                    rutaSource = .FileName.Normalize
                    'Disparar procesamiento:
                Catch ex As Exception
                    rutaSource = ""
                    ' Errors go to a fixed file under c:\precal, the same folder that receives
                    ' result.txt.
                    System.IO.File.WriteAllText("c:\precal\error.txt", "Excepción en programa." & ex.Message)
                End Try


                If rutaSource <> "" Then
                    ' rutaOut is the source path plus "_OUT_". The preview therefore lands at e.g.
                    ' C:\scans\frame.jpg_OUT_.BMP, the path given to Preview below and then
                    ' deleted.
                    ObtenerFormaDesdeFicheroImagen(rutaSource, rutaSource & "_OUT_")
                    ' Shown when the user asked for it or the result is not "EXITO"; an empty
                    ' result is first replaced by a generic error text.
                    If _visualizarResultado Or UCase(resultValue) <> "EXITO" Then
                        Dim frm As New frmMostrarResultado
                        If Trim(resultValue) = "" Then resultValue = "Error en proceso de lectura forma."
                        frm.textoResultado = resultValue
                        frm.Preview = rutaSource & "_OUT_.BMP"
                        frm.ShowDialog()
                        frm.Dispose()
                    End If
                    Try
                        System.IO.File.Delete(rutaSource & "_OUT_.BMP")
                    Catch ex As Exception

                    End Try
                    ' When Close succeeds, finaliza stops the process here, so the form is not
                    ' shown on this path.
                    Me.finaliza()
                Else
                    Dim rsMessage As MsgBoxResult = MsgBox("¿Deseas obtener la imagen desde el escaner?", MsgBoxStyle.YesNo, "¿escanear?")
                    If rsMessage = MsgBoxResult.Yes Then
                        Me.iniciarEscaneo()
                    Else
                        System.IO.File.WriteAllText("c:\precal\error.txt", "Cancelado por usuario.")
                        _visualizarResultado = False
                        Me.finaliza()
                    End If
                End If
            End With

        Else
            iniciarEscaneo()
        End If

    End Sub

    ''' <summary>
    ''' When Close returns, End stops the application at once, so code after a call to finaliza does
    ''' not run; an exception from Close is swallowed and End is then skipped.
    ''' </summary>
    Private Sub finaliza()
        Try
            Me.Close()
            End
        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region "CLASES PARA EL ESCANEO DESDE EL SOFTWARE TWAIN"

    'Inicio de Escaneo:
    Public Sub iniciarEscaneo()
        ' Reading Me.Handle forces the window handle to be created, so there is one to pass to
        ' Init and HookForm even though this runs from the constructor before the form is shown.
        lblMain.Text = "Initializing scanner ..."
        'Creamos e inicializamos el objeto tw de tipo twain
        tw = New TwainLib.Twain

        'Pasamos a tw el manejador de ventana del formulario, indispensable
        tw.Init(Me.Handle)

        'Creamos el filtro
        filtro = New FiltroDeMensajes
        'Obtenemos la imagen temporal:
        filtro.rutaImagen = rutaImagenTemporal
        'Pasamos tw al filtro:
        filtro.estableceTwain(tw)

        'Seleccionamos la fuente Twain del escaner si no la hay seleccionada:
        If tw.twAppId < 0 Or forceSelectScanner Then
            ' A negative twAppId or the -ss switch opens the scanner selection before anything
            ' else.
            tw.Select()
        End If

        'Una vez seleccionado el escaner, obligamos al formulario a usar el filtro.
        'La aplicación ya sólo recibirá mensajes de windows gracias al filtro
        Application.AddMessageFilter(filtro)
        ' The filter is registered before Acquire; the scan result comes back through its
        ' finEscaneo event, handled below.
        filtro.HookForm(Me.Handle)

        ' With -ss only the selection happens here; Acquire is not called.
        If Not forceSelectScanner Then
            lblMain.Text = "Getting image from scanner ..."
            tw.Acquire()
        End If
    End Sub

    ''' <summary>
    ''' XferDone either feeds the scanned image to the shape path (-ff) or compresses it to
    ''' rutaImagenSalida plus ".gzip", appending Result code 0, 7002 or 7001. Cancel before
    ''' compression appends code 1. Both outcomes write XMLresult as ASCII to rutaXMLSalida and
    ''' close the form; any other result is ignored.
    ''' </summary>
    Public Sub finEscaneo(ByVal resultat As Integer) Handles filtro.finEscaneo
        'Pasaremos a escuchar mensajes normalmente
        Select Case resultat
            Case FiltroDeMensajes.TW_RESULT.XferDone

                'La imagen debe ser comprimida y dejada en destino:

                'Obtenemos el fichero en BMP, que será leído por la API:
                Try
                    If fromfile Then
                        ' The form is unhooked before the shape path opens its own dialogs.
                        filtro.UnHookForm(Me.Handle)
                        ObtenerFormaDesdeFicheroImagen(rutaImagenTemporal, rutaImagenTemporal & "_OUT_")
                        If _visualizarResultado Or UCase(resultValue) <> "EXITO" Then
                            Dim frm As New frmMostrarResultado
                            If Trim(resultValue) = "" Then resultValue = "Error en proceso de lectura forma."
                            frm.textoResultado = resultValue
                            frm.Preview = rutaImagenTemporal & "_OUT_.BMP"
                            frm.ShowDialog()
                            frm.Dispose()
                        End If
                        Try
                            System.IO.File.Delete(rutaImagenTemporal & "_OUT_.BMP")
                        Catch ex As Exception

                        End Try

                        Me.finaliza()
                    Else
                        guardandoImagen = True
                        lblMain.Text = "Getting compressed image :-)"
                        Me.Refresh()
                        'Creamos un thumbnail de la imagen y la comprimimos
                        If GeneraImagen(rutaImagenTemporal, rutaImagenSalida, resolucion, "85") = "ImagenComprimida en GZIP" Then
                            lblMain.Text = "Finished successfully :-)"
                            Me.Refresh()
                            XMLresult.Append("<Result CodError=""0"">""Success""</Result>" & vbCrLf)
                            XMLresult.Append("</ScanSend>" & vbCrLf)
                        Else
                            lblMain.Text = "Fail. Compressed imaged was not generated :-("
                            Me.Refresh()
                            MsgBox("Fail. Compressed imaged was not generated :-(")
                            XMLresult.Append("<Result CodError=""7002"">""Fail. Compressed imaged was not generated.""</Result>" & vbCrLf)
                            XMLresult.Append("</ScanSend>" & vbCrLf)
                        End If

                    End If
                Catch Excep As Exception
                    Me.lblMain.Text = "Last scan finished with errors :-("
                    MsgBox("Last scan finished with errors :-(")
                    MsgBox("Error #7001.")
                    XMLresult.Append("<Result CodError=""7001"">Fail</Result>" & vbCrLf)
                    XMLresult.Append("</ScanSend>" & vbCrLf)
                Finally
                    ' Runs whether compression succeeded, failed or threw; a successful run ends
                    ' with <Result CodError="0">"Success"</Result> and then </ScanSend>.
                    IO.File.WriteAllText(rutaXMLSalida, XMLresult.ToString, System.Text.Encoding.ASCII)
                End Try
                Me.Close()

            Case FiltroDeMensajes.TW_RESULT.Cancel
                ' Guard so a Cancel raised after compression has begun leaves the document and the
                ' form alone.
                If Not guardandoImagen Then
                    XMLresult.Append("<Result CodError=""1"">Cancelled by user</Result>" & vbCrLf)
                    XMLresult.Append("</ScanSend>" & vbCrLf)
                    IO.File.WriteAllText(rutaXMLSalida, XMLresult.ToString, System.Text.Encoding.ASCII)
                    Me.Close()
                End If


        End Select

    End Sub

#End Region

#Region "CLASE PARA GENERAR IMAGEN DESDE EL FICHERO ESCANEADO"

    ''' <summary>
    ''' Downsizes origen with ImageMagick to a JPEG named origen plus "reduc.jpg" (e.g.
    ''' borrame.bmpreduc.jpg), then gzips it to destino plus ".gzip". A conversion error is shown,
    ''' but compression is still tried; if the JPEG is missing, the FileStream exception propagates
    ''' to finEscaneo's Catch. The returned text is the only success signal, and the JPEG is left on
    ''' disk.
    ''' </summary>
    Private Function GeneraImagen(ByVal origen As String, ByVal destino As String, ByVal resolucion As Integer, ByVal calidad As String) As String
        Dim copiado As String
        Dim numero As String
        numero = ""
        Dim magicImg As Object = Nothing
        Try
            magicImg = CreateObject("ImageMagickObject.MagickImage.1")
            numero = magicImg.convert("-adaptive-resize", "@" & resolucion, "-quality", calidad, origen, origen & "reduc.jpg")


        Catch excep As Exception
            MsgBox(excep.Message, MsgBoxStyle.Critical, "Error grave:")


        Finally
            magicImg = Nothing
        End Try

        'Comprimimos la imagen:
        If ComprimeImagen(origen & "reduc.jpg", destino & ".gzip") Then
            copiado = "ImagenComprimida en GZIP"
        Else
            copiado = "Imagen NO Copiada"

        End If
        Return copiado
    End Function

    ''' <summary>
    ''' Reads the whole input into memory and writes it gzip-compressed to rutaSalida, replacing any
    ''' existing file. It returns False only when the single Read returns fewer bytes than the file
    ''' length; open and write errors throw to the caller. An empty input gives a zero-length array
    ''' and a valid empty gzip.
    ''' </summary>
    Private Function ComprimeImagen(ByVal rutaEntrada As String, ByVal rutaSalida As String) As Boolean
        'Copiar y comprimir fichero
        Dim fs As System.IO.FileStream
        fs = New System.IO.FileStream(rutaEntrada, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)

        'Leemos el fichero:
        Dim bytesOriginales(fs.Length - 1) As Byte
        Dim lengthOriginal As Integer
        lengthOriginal = fs.Read(bytesOriginales, 0, bytesOriginales.Length)
        If lengthOriginal <> bytesOriginales.Length Then
            fs.Close()
            Return False
        End If
        fs.Close()

        Dim fs1 As New IO.FileStream(rutaSalida, IO.FileMode.Create, IO.FileAccess.Write, IO.FileShare.Write)
        ' leaveOpen is True, so fs1 stays open after gz.Close and is flushed and closed
        ' separately. gz must be closed first so the gzip trailer reaches fs1.
        Dim gz As New System.IO.Compression.GZipStream(fs1, IO.Compression.CompressionMode.Compress, True)
        gz.Write(bytesOriginales, 0, bytesOriginales.Length)
        gz.Flush()
        gz.Close()

        fs1.Flush()
        fs1.Close()
        Return True

    End Function

    ''' <summary>
    ''' Inflates a gzip file to rutaSalida in 4096-byte chunks. The output is created, replacing any
    ''' old file, before the input is opened. Returns False if reading or writing throws and True
    ''' otherwise; all three streams are disposed either way.
    ''' </summary>
    Private Function DescomprimeImagen(ByVal rutaEntrada As String, ByVal rutaSalida As String) As Boolean
        Dim fsFichero As New IO.FileStream(rutaSalida, IO.FileMode.Create, IO.FileAccess.Write, IO.FileShare.None)
        Dim fs As New System.IO.FileStream(rutaEntrada, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
        Dim gz As New System.IO.Compression.GZipStream(fs, IO.Compression.CompressionMode.Decompress, True)
        ' Declares 4097 bytes (upper bound 4096); each read uses only the first 4096.
        Dim bufferTemporal(4096) As Byte
        Dim numBytesRead As Integer
        Try
            ' A read may return fewer bytes than asked before the end; only 0 ends the data.
            Do
                numBytesRead = gz.Read(bufferTemporal, 0, 4096)
                If numBytesRead > 0 Then 'guardamos los numBytesRead bytes leidos en el bufferTemporal
                    fsFichero.Write(bufferTemporal, 0, numBytesRead)
                End If
            Loop While numBytesRead > 0
            fsFichero.Flush()
        Catch ex As Exception
            Return False
        Finally
            gz.Dispose()
            fs.Dispose()
            fsFichero.Dispose()
        End Try
        Return True
    End Function

#End Region

#Region "EXTRACCIÓN DE FORMA DESDE LA IMAGEN"

    ''' <summary>
    ''' Converts rutaIn into one or more "&lt;name&gt;.adaptada*" JPEGs and lets the user pick a
    ''' page, lens side and marker points in frmSeleccionarOjo. It gzips the chosen page and sends
    ''' it Base64-encoded, with the DatosAdicionales XML, to the web service. The reply becomes
    ''' rutaOut.BMP, and the table from leerFicheroFormaXML goes to c:\precal\result.txt.
    ''' resultValue and _visualizarResultado are left set for the caller.
    ''' </summary>
    Public Sub ObtenerFormaDesdeFicheroImagen(ByVal rutaIn As String, ByVal rutaOut As String)
        Dim codigoImagen As String = ""
        Dim codigoImagen64 As String = ""

        Dim codigoForma64 As String = ""

        Dim datosAdicionalesRecoger As String = "" 'con esto podemos meter lo que queramos

        'Creamos proxy con la dirección del web service
        Dim ws As New alroza_es_GetFormaFromImagen.Service1
        Dim origenJPGnuevo As String = ""
        Dim frmOjo As New frmSeleccionarOjo
        Dim ojoDatosAdicionales As String

        Dim rutaFormaResult As String = "c:\precal\result.txt"

        Dim origenTemporalPDF As String = ""

        Dim magicImg As Object
        Try
            origenJPGnuevo = rutaIn & ".adaptada.jpg"
            Try
                ' Removes leftovers from an earlier run with the same input name, so the page list
                ' shown later holds only this run's output.
                For Each archivo As String In IO.Directory.GetFiles(System.IO.Path.GetDirectoryName(origenJPGnuevo), IO.Path.GetFileName(rutaIn) & ".adaptada*")
                    Try
                        System.IO.File.Delete(archivo)
                    Catch ex As Exception

                    End Try
                Next
            Catch ex As Exception

            End Try

            magicImg = CreateObject("ImageMagickObject.MagickImage.1")
            ' A copy named "a" plus the original extension in the same folder, e.g.
            ' C:\scans\frame.pdf gives C:\scans\a.pdf. It is made for every type, only the PDF
            ' branch reads it, and it is deleted after conversion.
            origenTemporalPDF = System.IO.Path.GetDirectoryName(rutaIn) & "\a" & System.IO.Path.GetExtension(rutaIn)

            Try
                ' File.Copy does not overwrite, so any earlier copy is deleted first.
                System.IO.File.Delete(origenTemporalPDF)
            Catch ex As Exception

            End Try

            System.IO.File.Copy(rutaIn, origenTemporalPDF)
            If UCase(System.IO.Path.GetExtension(rutaIn)) = ".PDF" Then
                ' -density 300 placed before the input sets the resolution used to rasterise the
                ' PDF. A multi-page input can produce several numbered JPEGs, which is why later
                ' lookups use the ".adaptada*" pattern instead of the single name.
                codigoImagen = magicImg.convert("-adaptive-resize", "@1200000", "-density", 300, "-quality", 85, origenTemporalPDF, origenJPGnuevo)
            ElseIf UCase(System.IO.Path.GetExtension(rutaIn)) = ".TIF" Then
                codigoImagen = magicImg.convert("-adaptive-resize", "@1200000", "-quality", 85, rutaIn, origenJPGnuevo)
            Else
                codigoImagen = magicImg.convert("-adaptive-resize", "@1200000", "-quality", 85, rutaIn, origenJPGnuevo)
            End If


        Catch excep As Exception
            MsgBox(excep.Message, MsgBoxStyle.Critical, "Error grave:")

        Finally
            magicImg = Nothing
        End Try


        Try
            System.IO.File.Delete(origenTemporalPDF)
        Catch ex As Exception

        End Try

        frmOjo.Text = Application.ProductVersion
        frmOjo.TopMost = True
        ' Sorted by name, so the pages come in order whatever order the folder lists them in.
        frmOjo.matrizImagenes = IO.Directory.GetFiles(System.IO.Path.GetDirectoryName(origenJPGnuevo), IO.Path.GetFileName(rutaIn) & ".adaptada*").OrderBy(Function(f) f).ToArray
        frmOjo.ShowDialog()


        ' "I" maps to "L", and any other answer maps to "R".
        If frmOjo.ojo = "I" Then
            ojoDatosAdicionales = "L"
        Else
            ojoDatosAdicionales = "R"
        End If

        datosAdicionalesRecoger = "<DatosAdicionales>"

        If ojoDatosAdicionales <> "" Then
            datosAdicionalesRecoger &= "<PosicionLente>" & ojoDatosAdicionales & "</PosicionLente>"
        End If

        If Not (frmOjo.rombos Is Nothing) Then
            datosAdicionalesRecoger &= "<PosicionRombos>"


            For Each rombo As PointF In frmOjo.rombos
                ' Points with X or Y equal to zero are left out; the rest are written as
                ' percentages, e.g. PointF(12.5, 40) gives <R X="12.5%" Y="40%" />.
                If rombo.X <> 0 And rombo.Y <> 0 Then
                    datosAdicionalesRecoger &= "<R X=""" & rombo.X & "%"" Y=""" & rombo.Y & "%"" />"
                End If
            Next
            datosAdicionalesRecoger &= "</PosicionRombos>"
        End If

        ' Result, e.g. <DatosAdicionales><PosicionLente>L</PosicionLente><PosicionRombos><R
        ' X="12.5%" Y="40%" /></PosicionRombos></DatosAdicionales>.
        datosAdicionalesRecoger &= "</DatosAdicionales>"


        ' From here on, origenJPGnuevo is the page the user picked, not the name built above.
        origenJPGnuevo = frmOjo.ficheroSeleccionado
        _visualizarResultado = frmOjo.VisualizarResultado


        frmOjo.Dispose()

        'comprimimos la imagen valida:
        ComprimeImagen(origenJPGnuevo, origenJPGnuevo & ".gzip")

        'Eliminamos ficheros de salida previos
        Try
            ' Output names from an earlier run are cleared so stale files cannot be picked up
            ' below.
            System.IO.File.Delete(rutaOut & ".XML")
        Catch ex As Exception

        End Try
        Try
            System.IO.File.Delete(rutaOut & ".BMP")
        Catch ex As Exception

        End Try
        Try
            System.IO.File.Delete(rutaOut & ".gzip")
        Catch ex As Exception

        End Try

        'leemos la imagen comprimida:
        Dim bytesGZIP() As Byte

        ' Read into memory before the cleanup below, whose ".adaptada*" pattern also matches this
        ' .gzip when the chosen page sits in that folder.
        bytesGZIP = System.IO.File.ReadAllBytes(origenJPGnuevo & ".gzip")

        'Borramos los ficheros temporales:
        For Each archivo As String In IO.Directory.GetFiles(System.IO.Path.GetDirectoryName(origenJPGnuevo), IO.Path.GetFileName(rutaIn) & ".adaptada*")
            Try
                System.IO.File.Delete(archivo)
            Catch ex As Exception

            End Try
        Next

        Try
            System.IO.File.Delete(origenJPGnuevo & ".gzip")
        Catch ex As Exception

        End Try


        codigoImagen64 = Convert.ToBase64String(bytesGZIP, 0, bytesGZIP.Length)

        'Call Web Service
        Try
            ' The image goes out as Base64 of the gzip. The reply is Base64 of a gzip holding the
            ' BMP preview, which ends up in rutaOut.BMP, where the callers load it.
            codigoForma64 = ws.GetFormaFromImagen(codigoImagen64, datosAdicionalesRecoger)
            System.IO.File.WriteAllBytes(rutaOut & ".gzip", Convert.FromBase64String(codigoForma64)) 'escribimos bytes de la imagen en fichero destino
            DescomprimeImagen(rutaOut & ".gzip", rutaOut & ".BMP")
            Try
                System.IO.File.Delete(rutaOut & ".gzip")
            Catch ex As Exception

            End Try
            ' The XML written and then parsed is the DatosAdicionales text built above;
            ' rutaOut.XML is deleted after parsing.
            System.IO.File.WriteAllText(rutaOut & ".XML", datosAdicionalesRecoger)
            ' leerFicheroFormaXML also sets resultValue. Anything thrown in this block is shown as
            ' a connection error and leaves resultValue as it was.
            System.IO.File.WriteAllText(rutaFormaResult, leerFicheroFormaXML(rutaOut & ".XML"))
        Catch ErrorCarga As Exception
            MsgBox("Error procesando la imagen" & vbCrLf & ErrorCarga.Message, MsgBoxStyle.Critical, "Error de conexión.")
        Finally
            'Deallocate objet
            ws.Dispose()
        End Try

        Try
            System.IO.File.Delete(rutaOut & ".XML")
        Catch ex As Exception

        End Try

    End Sub

    Private Function adaptaImagenAWebService(ByVal origen As String, ByVal destino As String) As Integer
        Return 0
    End Function

    ''' <summary>
    ''' Resultado sets resultValue, and any value other than EXITO stops reading. Muestras' N sizes
    ''' the arrays; each M must carry an i equal to its position counted from 0; Angulo and Radio
    ''' fill the current sample. On EXITO it returns a header plus one line per sample; otherwise,
    ''' or on an index mismatch or error, it returns "".
    ''' </summary>
    Private Function leerFicheroFormaXML(ByVal ruta As String) As String
        Dim i As Integer = 0
        Dim radiosMuestras(0) As Double, thetaMuestras(0) As Double, tabla As New System.Text.StringBuilder("THETA: R: X: Y:" & vbLf)
        Dim x As Double, y As Double
        Dim MuestraIndexStr As String

        Dim valorNmuestras As String
        Dim dtd As String = "<!ELEMENT FormaMontura (DatosAdicionales?, DatosProceso , ParametrosEntrada , Muestras?)> " & _
            "<!ELEMENT DatosAdicionales (R?)> " & _
            "<!ELEMENT DatosProceso (Resultado , TSLlamada , TSReturn)> " & _
            "<!ELEMENT ParametrosEntrada (ImagenEntrada , FicherosSalida , NRadios)> " & _
            "<!ELEMENT Muestras (M+)> " & _
            "<!ELEMENT R (#PCDATA)> " & _
            "<!ELEMENT Resultado (#PCDATA)> " & _
            "<!ELEMENT TSLlamada (#PCDATA)> " & _
            "<!ELEMENT TSReturn (#PCDATA)> " & _
            "<!ELEMENT ImagenEntrada (#PCDATA)> " & _
            "<!ELEMENT FicherosSalida (#PCDATA)> " & _
            "<!ELEMENT NRadios (#PCDATA)> " & _
            "<!ELEMENT M (Angulo , Radio)> " & _
            "<!ELEMENT Angulo (#PCDATA)> " & _
            "<!ELEMENT Radio (#PCDATA)> " & _
            "<!ATTLIST M " & vbTab & "i NMTOKEN #REQUIRED> " & _
            "<!ATTLIST ImagenEntrada " & vbTab & "default NMTOKEN #REQUIRED> " & _
            "<!ATTLIST FicherosSalida " & vbTab & "default NMTOKEN #REQUIRED> " & _
            "<!ATTLIST NRadios " & vbTab & "default NMTOKEN #REQUIRED> " & _
            "<!ATTLIST Resultado " & vbTab & "NError NMTOKEN #REQUIRED> " & _
            vbTab

        Dim rd As System.Xml.XmlTextReader = Nothing
        Try

            resultValue = ""
            Dim ficheroDtd As String = IO.Path.Combine(IO.Path.GetDirectoryName(ruta), "FormaMontura.dtd")
            ' The DTD text is written next to the parsed file as FormaMontura.dtd before reading
            ' starts.
            System.IO.File.WriteAllText(ficheroDtd, dtd)
            rd = New System.Xml.XmlTextReader(ruta)
            ' With no resolver, the reader does not fetch external resources such as that DTD.
            rd.XmlResolver = Nothing
            rd.WhitespaceHandling = Xml.WhitespaceHandling.None
            Do While rd.Read
                If rd.IsStartElement Then

                    Select Case UCase(rd.Name)
                        Case "RESULTADO"
                            rd.Read()
                            resultValue = rd.Value
                            If UCase(resultValue) <> "EXITO" Then
                                Exit Do
                            End If

                        Case "NRADIOS" 'Nº muestras
                            rd.Read()

                        Case "MUESTRAS" 'Estructura contenedora
                            valorNmuestras = rd.GetAttribute("N")
                            ' N="360" gives arrays indexed 0..359.
                            ReDim radiosMuestras(CInt(Val(valorNmuestras)) - 1)
                            ReDim thetaMuestras(CInt(Val(valorNmuestras)) - 1)
                        Case "M"
                            MuestraIndexStr = rd.GetAttribute("i")
                            ' The counter starts at 0, so samples must appear as i="0", i="1", and
                            ' so on; a gap or reordering stops parsing with a message. After the
                            ' check, i is incremented, so i - 1 below is the current sample.
                            If Val(MuestraIndexStr) <> i Then
                                MsgBox("Error en fichero XML. Posiblemente la forma no sea correcta.")
                                Return ""
                            End If
                            i += 1
                        Case "ANGULO"
                            rd.Read()
                            thetaMuestras(i - 1) = Val(rd.Value)
                        Case "RADIO"
                            rd.Read()
                            radiosMuestras(i - 1) = Val(rd.Value)
                    End Select

                End If
            Loop
            rd.Close()
            If UCase(resultValue) = "EXITO" Then
                ' Without a Muestras element, the arrays keep their initial single slot, which
                ' yields one all-zero line.
                For i1 As Integer = 0 To thetaMuestras.Length - 1
                    ' Degrees to radians. Theta 90 with radius 25 gives x ≈ 0 and y = 25, appended
                    ' as "90.0000 25.0000 25.0000 0.0000": the columns are theta, radius, y, x,
                    ' each with four decimals and a dot separator whatever the culture.
                    x = radiosMuestras(i1) * Math.Cos((thetaMuestras(i1) * Math.PI) / 180)
                    y = radiosMuestras(i1) * Math.Sin((thetaMuestras(i1) * Math.PI) / 180)
                    tabla.Append(Replace(Format(thetaMuestras(i1), "0.0000"), ",", ".") & " " & Replace(Format(radiosMuestras(i1), "0.0000"), ",", ".") & " " & Replace(Format(y, "0.0000"), ",", ".") & " " & Replace(Format(x, "0.0000"), ",", ".") & vbLf)
                Next
            Else
                Return ""
            End If

        Catch ex As Exception
            MsgBox("Error en la lectura del fichero: " & ex.Message)
            Return ""
        Finally
            ' Closed on every way out, or the file stays locked and its later delete fails.
            If rd IsNot Nothing Then rd.Close()
        End Try

        Return tabla.ToString

    End Function

#End Region


End Class
