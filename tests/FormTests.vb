''' <summary>
''' Each test runs Form1 as a user would, in a new working folder that holds the stand-in CSD and
''' the stamping service's files (stubs/), and records the caption of each message box it shows.
''' </summary>
Public Class FormTests
    Implements IDisposable

    ''' <summary>
    ''' Element lookups below combine these with a local name, as in cfdi + "Complemento".
    ''' CartaPorte 1.0 and 2.0 use separate namespaces, so a query for one version never matches
    ''' elements of the other.
    ''' </summary>
    Private Shared ReadOnly cfdi As XNamespace = "http://www.sat.gob.mx/cfd/3"
    Private Shared ReadOnly tfd As XNamespace = "http://www.sat.gob.mx/TimbreFiscalDigital"
    Private Shared ReadOnly nomina12 As XNamespace = "http://www.sat.gob.mx/nomina12"
    Private Shared ReadOnly pago10 As XNamespace = "http://www.sat.gob.mx/Pagos"
    Private Shared ReadOnly cartaporte As XNamespace = "http://www.sat.gob.mx/CartaPorte"
    Private Shared ReadOnly cartaporte20 As XNamespace = "http://www.sat.gob.mx/CartaPorte20"

    ''' <summary>
    ''' xUnit builds a new instance for every test, so each test gets its own randomly named folder
    ''' and cannot see files written by another test.
    ''' </summary>
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), "cfdi33-" & Path.GetRandomFileName())
    ''' <summary>
    ''' The field initializer creates the form before the constructor body runs, but the form is
    ''' only shown after the working folder and environment are in place.
    ''' </summary>
    Private ReadOnly form As New cfdi33_VBNET.Form1()

    Public Sub New()
        Directory.CreateDirectory(folder)
        ' Every .cer and .key next to the test assembly is copied, including pac.cer, which the
        ' seal test later reads. EndsWith is case-sensitive, so only lower-case extensions match.
        For Each file In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory).Where(Function(f) f.EndsWith(".cer") OrElse f.EndsWith(".key"))
            System.IO.File.Copy(file, Path.Combine(folder, Path.GetFileName(file)))
        Next
        ' The form reads and writes bare file names, so making the folder current is what puts
        ' ejemplo33.xml and the other outputs where the tests load them by relative path.
        Directory.SetCurrentDirectory(folder)
        Environment.SetEnvironmentVariable("VIRTUALXML_PAC_DIR", folder)
        form.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Dispose()
        ' The working directory is moved out of the folder before the recursive delete, so the
        ' folder is not in use when it is removed.
        Directory.SetCurrentDirectory(Path.GetTempPath())
        Directory.Delete(folder, True)
    End Sub

    ''' <summary>Runs the action and returns the captions of the message boxes it showed, closing each.</summary>
    Private Function Captions(action As Action) As List(Of String)
        ' Captions are recorded in the order the boxes appear. The seen set keeps a box that is
        ' still listed on a later tick from being counted twice.
        Dim shown As New List(Of String)
        Dim seen As New HashSet(Of Form)
        ' Tick runs on the UI thread whenever a message loop pumps, including the modal loop of a
        ' box shown inside action. That lets each box be read and closed while action is still
        ' blocked on it.
        Using timer As New Timer With {.Interval = 20}
            AddHandler timer.Tick, Sub()
                                       ' Any open form that is not a Form1 counts as a message
                                       ' box. ToList takes a snapshot because Close changes
                                       ' OpenForms during the loop.
                                       For Each box In Application.OpenForms.Cast(Of Form)().Where(Function(f) Not TypeOf f Is cfdi33_VBNET.Form1).ToList()
                                           If seen.Add(box) Then shown.Add(box.Text) : box.Close()
                                       Next
                                   End Sub
            timer.Start()
            action()
        End Using
        Return shown
    End Function

    Private Function Click(button As String) As List(Of String)
        ' The button is found by control name among the form's top-level controls. PerformClick
        ' does nothing on a disabled button.
        Return Captions(Sub() CType(form.Controls(button), Button).PerformClick())
    End Function

    Private Shared Function Results(caption As String) As String()
        ' Builds eight captions from a zero-based index. For example, "CFDI33 Basico" yields
        ' "CFDI33 Basico (1) - Resultado" through "CFDI33 Basico (8) - CadenaSAT".
        Return {"Resultado", "Error", "Certificado", "Sello", "Cadena", "CertificadoSAT", "SelloSAT", "CadenaSAT"}.Select(Function(label, i) caption & " (" & (i + 1) & ") - " & label).ToArray()
    End Function

    Private Function Ledger() As String
        ' timbres.txt holds one space-separated line per stamped CFDI: UUID, two tax ids, total,
        ' status, and optionally a related UUID.
        Return System.IO.File.ReadAllText(Path.Combine(folder, "timbres.txt"))
    End Function

    Private Shared Function Stamp(root As XElement) As XElement
        Dim timbre = root.Element(cfdi + "Complemento").Element(tfd + "TimbreFiscalDigital")
        ' The pattern accepts only upper-case version-4 UUIDs: the third group starts with 4 and
        ' the fourth with 8, 9, A or B.
        Assert.Matches("^[0-9A-F]{8}-[0-9A-F]{4}-4[0-9A-F]{3}-[89AB][0-9A-F]{3}-[0-9A-F]{12}$", timbre.@UUID)
        Return timbre
    End Function

    <Fact>
    Public Sub Start_OpensForm1WithItsSevenButtons()
        Dim seen As New List(Of String)
        Dim onIdle As EventHandler = Sub()
                                         ' The form created by the test is excluded, so only the
                                         ' Form1 opened by Main is inspected.
                                         Dim main = Application.OpenForms.OfType(Of cfdi33_VBNET.Form1)().FirstOrDefault(Function(f) f IsNot form)
                                         ' Idle fires repeatedly; the count check makes the
                                         ' capture run once.
                                         If main Is Nothing OrElse seen.Count > 0 Then Return
                                         seen.Add(main.Text)
                                         ' Buttons are ordered by Top, so the list follows their
                                         ' vertical layout, each written as "text=Enabled".
                                         seen.AddRange(main.Controls.OfType(Of Button)().OrderBy(Function(b) b.Top).Select(Function(b) b.Text & "=" & b.Enabled))
                                         ' Closing the main form ends the message loop started by
                                         ' Main, which lets Invoke return.
                                         main.Close()
                                     End Sub
        AddHandler Application.Idle, onIdle
        Try
            Dim app = GetType(cfdi33_VBNET.Form1).Assembly.GetType("cfdi33_VBNET.My.MyApplication")
            ' Main takes a string array, so the argument list wraps an empty one.
            app.GetMethod("Main", BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic).Invoke(Nothing, {New String() {}})
        Finally
            ' Removing the handler in Finally keeps it from running after this test, even if Main
            ' throws.
            RemoveHandler Application.Idle, onIdle
        End Try
        Assert.Equal({"CFDI33 - VB.NET", "Genera CFDI 3.3=True", "Complemento Nomina12=True", "Complemento Pagos10=True", "Complemento CartaPorte10=False",
                      "Complemento CartaPorte20=True", "CancelaCFDI=True", "GetStatusCFDI=True"}, seen)
    End Sub

    <Fact>
    Public Sub GeneraCFDI33_WritesTheSealedAndStampedInvoice()
        Assert.Equal(Results("CFDI33 Basico"), Click("btnGeneraCFDI33"))
        Dim root = XDocument.Load("ejemplo33.xml").Root
        Assert.Equal("1102.00", root.@Total)
        Assert.Matches("^\d{4}-\d\d-\d\dT\d\d:\d\d:\d\d$", root.@Fecha)
        Assert.Equal(4, root.Element(cfdi + "CfdiRelacionados").Elements(cfdi + "CfdiRelacionado").Count)
        Assert.Equal({"80.00", "72.00"}, root.Element(cfdi + "Conceptos").Elements(cfdi + "Concepto").Select(Function(c) c.Element(cfdi + "Impuestos").Element(cfdi + "Traslados").Element(cfdi + "Traslado").@Importe))
        Dim timbre = Stamp(root)
        ' The ledger must begin with the new UUID and the invoice total in vigente state, followed
        ' by a related UUID. The trailing space requires at least one more field.
        Assert.StartsWith(timbre.@UUID & " AAA010101AAA REJ010101AB1 1102.00 vigente FF93C8BE-AF7B-4FC5-8854-6DAE18CFB5B4 ", Ledger())
    End Sub

    ''' <summary>The seal and the stamp, checked against the rules with .NET's own RSA.</summary>
    <Fact>
    Public Sub GeneraCFDI33_SealAndStampVerify()
        Click("btnGeneraCFDI33")
        Dim root = XDocument.Load("ejemplo33.xml").Root
        Dim timbre = Stamp(root)
        Dim csd As New X509Certificate2(Convert.FromBase64String(root.@Certificado))
        ' GetSerialNumber returns the serial least-significant byte first, so it is reversed
        ' before reading its bytes as ASCII.
        Assert.Equal(Encoding.ASCII.GetString(csd.GetSerialNumber().Reverse().ToArray()), root.@NoCertificado)
        ' Rebuilds the original chain from every attribute in document order, skipping stamp
        ' elements, namespace declarations, Sello and Certificado. Attributes a and b give
        ' "||a|b||".
        Dim cadena = "||" & String.Join("|", root.DescendantsAndSelf().Where(Function(e) e.Name.Namespace <> tfd).SelectMany(Function(e) e.Attributes()) _
            .Where(Function(a) Not a.IsNamespaceDeclaration AndAlso a.Name <> "Sello" AndAlso a.Name <> "Certificado").Select(Function(a) a.Value)) & "||"
        Assert.True(csd.GetRSAPublicKey().VerifyData(Encoding.UTF8.GetBytes(cadena), Convert.FromBase64String(root.@Sello), HashAlgorithmName.SHA256, RSASignaturePadding.Pkcs1))
        Dim pac As New X509Certificate2(Path.Combine(folder, "pac.cer"))
        ' Joining {"|", a, b, "|"} with "|" gives "||a|b||", so the stamp chain is framed with
        ' double pipes.
        Dim cadenaSAT = String.Join("|", {"|", timbre.@Version, timbre.@UUID, timbre.@FechaTimbrado, timbre.@RfcProvCertif, root.@Sello, timbre.@NoCertificadoSAT, "|"})
        Assert.Equal(root.@Sello, timbre.@SelloCFD)
        Assert.True(pac.GetRSAPublicKey().VerifyData(Encoding.UTF8.GetBytes(cadenaSAT), Convert.FromBase64String(timbre.@SelloSAT), HashAlgorithmName.SHA256, RSASignaturePadding.Pkcs1))
    End Sub

    <Fact>
    Public Sub Nomina12_WritesTheStampedPayroll()
        Assert.Equal(Results("CFDI33 Honorarios"), Click("btnGeneraHonorarios"))
        Dim root = XDocument.Load("salida.xml").Root
        Dim nomina = root.Element(cfdi + "Complemento").Element(nomina12 + "Nomina")
        ' Comparing whole sequences checks order as well as values, and also that no other child
        ' element is present.
        Assert.Equal({"1.2", "1652.00", "123.00"}, {nomina.@Version, nomina.@TotalPercepciones, nomina.@TotalDeducciones})
        Assert.Equal({"Emisor", "Receptor", "Percepciones", "Deducciones"}, nomina.Elements().Select(Function(e) e.Name.LocalName))
        Assert.Equal("P586W", nomina.Element(nomina12 + "Receptor").Attribute("Antigüedad").Value)
        Assert.Equal({"ISR SALARIOS", "IMSS"}, nomina.Element(nomina12 + "Deducciones").Elements(nomina12 + "Deduccion").Select(Function(d) d.@Concepto))
        Stamp(root)
    End Sub

    <Fact>
    Public Sub Pagos10_WritesTheStampedPayment()
        Assert.Equal(Results("CFDI33 Pagos"), Click("btnGeneraPagos"))
        Dim root = XDocument.Load("ejemplo33conpagos.xml").Root
        Dim pago = root.Element(cfdi + "Complemento").Element(pago10 + "Pagos").Element(pago10 + "Pago")
        Assert.Equal("1160.00", pago.@Monto)
        ' The payment references the same UUID that the basic invoice's ledger line ends with.
        Assert.Equal("FF93C8BE-AF7B-4FC5-8854-6DAE18CFB5B4", pago.Element(pago10 + "DoctoRelacionado").@IdDocumento)
        Stamp(root)
    End Sub

    <Fact>
    Public Sub WithoutTheCsd_ShowsOneErrorAndWritesNoFile()
        System.IO.File.Delete("CSD_KIJ0906199R1.cer")
        ' Exactly one caption is expected: the CSD error stops the run before any of the eight
        ' result boxes appear.
        Assert.Equal({"Error en el CSD"}, Click("btnGeneraCFDI33"))
        Assert.False(System.IO.File.Exists("ejemplo33.xml"))
        ' A certificate that is not the key's own cannot carry its seal.
        System.IO.File.Copy("pac.cer", "CSD_KIJ0906199R1.cer")
        Assert.Equal({"Error en el CSD"}, Click("btnGeneraCFDI33"))
        Assert.False(System.IO.File.Exists("ejemplo33.xml"))
    End Sub

    <Fact>
    Public Sub CartaPorte20_WritesTheStampedFreightInvoice()
        Assert.Equal(Results("CFDI33 CartaPorte20"), Click("btnGeneraCartaPorte20"))
        Dim root = XDocument.Load("CFDI33conCartaPorte20.xml").Root
        Dim impuestos = root.Element(cfdi + "Conceptos").Element(cfdi + "Concepto").Element(cfdi + "Impuestos")
        ' Traslados must come before Retenciones inside the concept's taxes.
        Assert.Equal({"Traslados", "Retenciones"}, impuestos.Elements().Select(Function(e) e.Name.LocalName))
        Dim carta = root.Element(cfdi + "Complemento").Element(cartaporte20 + "CartaPorte")
        Assert.Equal("2.0", carta.@Version)
        Assert.Equal({"Origen", "Destino", "Destino"}, carta.Element(cartaporte20 + "Ubicaciones").Elements(cartaporte20 + "Ubicacion").Select(Function(u) u.@TipoUbicacion))
        Dim mercancias = carta.Element(cartaporte20 + "Mercancias")
        Assert.Equal({"DE202020", "DE202021"}, mercancias.Elements(cartaporte20 + "Mercancia").Select(Function(m) m.Element(cartaporte20 + "CantidadTransporta").@IDDestino))
        Dim auto = mercancias.Element(cartaporte20 + "Autotransporte")
        Assert.Equal({"IdentificacionVehicular", "Seguros", "Remolques"}, auto.Elements().Select(Function(e) e.Name.LocalName))
        Assert.Equal("PAX1234", auto.Element(cartaporte20 + "Remolques").Element(cartaporte20 + "Remolque").@Placa)
        Dim figuras = carta.Element(cartaporte20 + "FiguraTransporte").Elements(cartaporte20 + "TiposFigura").ToList()
        Assert.Equal({"01", "02", "04"}, figuras.Select(Function(f) f.@TipoFigura))
        ' The binary If returns ParteTransporte when present and otherwise Calle. The last child
        ' has no ParteTransporte, so its Calle value is compared.
        Assert.Equal({"PT01", "PT02", "calle"}, figuras(1).Elements().Select(Function(e) If(e.@ParteTransporte, e.@Calle)))
        Stamp(root)
    End Sub

    ''' <summary>Its button starts disabled in the designer, so the handler is run directly.</summary>
    <Fact>
    Public Sub CartaPorte10Handler_WritesTheStampedTransfer()
        ' The handler is private, so it is looked up by name with NonPublic. It runs inside
        ' Captions, so its message boxes are still collected.
        Dim handler = GetType(cfdi33_VBNET.Form1).GetMethod("btnGeneraCartaPorte_Click", BindingFlags.Instance Or BindingFlags.NonPublic)
        Assert.Equal(Results("CFDI33 CartaPorte"), Captions(Sub() handler.Invoke(form, {form, EventArgs.Empty})))
        Dim root = XDocument.Load("CFDI33conCartaPorte.xml").Root
        Dim carta = root.Element(cfdi + "Complemento").Element(cartaporte + "CartaPorte")
        Dim ubicaciones = carta.Element(cartaporte + "Ubicaciones").Elements(cartaporte + "Ubicacion").ToList()
        Assert.Equal({"Origen", "Domicilio"}, ubicaciones(0).Elements().Select(Function(e) e.Name.LocalName))
        Assert.Equal({"Destino", "Domicilio"}, ubicaciones(1).Elements().Select(Function(e) e.Name.LocalName))
        Assert.Equal("900", ubicaciones(1).@DistanciaRecorrida)
        Dim mercancias = carta.Element(cartaporte + "Mercancias")
        Assert.Equal({"Mercancia", "Mercancia", "AutotransporteFederal"}, mercancias.Elements().Select(Function(e) e.Name.LocalName))
        Assert.Equal("C3", mercancias.Element(cartaporte + "AutotransporteFederal").Element(cartaporte + "IdentificacionVehicular").@ConfigVehicular)
        Assert.Equal("LUIS GOMEZ RUIZ", carta.Element(cartaporte + "FiguraTransporte").Element(cartaporte + "Operadores").Element(cartaporte + "Operador").@NombreOperador)
        Stamp(root)
    End Sub

    ''' <summary>
    ''' The cancel and status buttons act on these fixed UUIDs. The tests seed ledger lines for
    ''' them, and a ledger without them yields NotFounded.
    ''' </summary>
    Private Const Cancelled As String = "95EE622E-A3D5-427A-AB97-EFB6CBF1994D"
    Private Const Queried As String = "D3DB77B4-C328-4B13-8162-1C0142C73213"

    Private Sub Record(ParamArray lines As String())
        ' Replaces the whole ledger, so each call sets the complete state for the next click.
        System.IO.File.WriteAllLines(Path.Combine(folder, "timbres.txt"), lines)
    End Sub

    <Fact>
    Public Sub CancelaCFDI_CancelsAVigenteCfdiAndShowsTheResults()
        Record(Cancelled & " AAA010101AAA XAXX010101000 258.62 vigente")
        Assert.Equal({"Cancelado", "Archivo de Resultados"}, Click("btnCancelaCFDI"))
        ' Only the status field changes to cancelado, and the ledger is expected to end in a
        ' single line feed.
        Assert.Equal(Cancelled & " AAA010101AAA XAXX010101000 258.62 cancelado" & vbLf, Ledger())
        Assert.Contains("Codigo=0", System.IO.File.ReadAllText("resultados.ini"))
        Assert.Contains(Cancelled, System.IO.File.ReadAllText("log.txt"))
    End Sub

    <Fact>
    Public Sub CancelaCFDI_RefusesUnknownRelatedAndMismatchedCfdis()
        Record("9A9A9A9A-0000-4000-8000-000000000000 AAA010101AAA XAXX010101000 258.62 vigente")
        Assert.Equal({"NotFounded", "Archivo de Resultados"}, Click("btnCancelaCFDI"))
        ' The second line names Cancelled as its related UUID in the last field, which makes
        ' Cancelled not cancelable.
        Record(Cancelled & " AAA010101AAA XAXX010101000 258.62 vigente", "9A9A9A9A-0000-4000-8000-000000000000 AAA010101AAA XAXX010101000 10.00 vigente " & Cancelled)
        Assert.Equal({"No Cancelable", "Archivo de Resultados"}, Click("btnCancelaCFDI"))
        ' The total differs by one cent from the requested amount, which yields Error instead of a
        ' cancellation.
        Record(Cancelled & " AAA010101AAA XAXX010101000 258.63 vigente")
        Assert.Equal({"Error", "Archivo de Resultados"}, Click("btnCancelaCFDI"))
        ' Only the last seeded ledger is checked: the refused cancellation left it vigente.
        Assert.Contains("vigente", Ledger())
    End Sub

    <Fact>
    Public Sub GetStatusCFDI_TellsVigenteRelatedAndCancelled()
        Record(Queried & " AAA010101AAA VEME800513DU2 5000.00 vigente")
        Assert.Equal({"Cancelable", "Archivo de Resultados"}, Click("btnGetStatusCFDI"))
        ' A vigente CFDI that lists Queried as related turns its status from Cancelable to No
        ' Cancelable.
        Record(Queried & " AAA010101AAA VEME800513DU2 5000.00 vigente", "9A9A9A9A-0000-4000-8000-000000000000 AAA010101AAA VEME800513DU2 1.00 vigente " & Queried)
        Assert.Equal({"No Cancelable", "Archivo de Resultados"}, Click("btnGetStatusCFDI"))
        ' A cancelled entry reports Cancelado regardless of any related CFDI.
        Record(Queried & " AAA010101AAA VEME800513DU2 5000.00 cancelado")
        Assert.Equal({"Cancelado", "Archivo de Resultados"}, Click("btnGetStatusCFDI"))
    End Sub

End Class
