' Windows Forms button handlers that build CFDI 3.3 XML documents through the handle-based
' functions in wrappers and show what comes back. Each of the five generation handlers follows the
' same sequence. It creates a handle with VirtualXML_New, loads the service credentials,
' comprobante, issuer, receiver, line items and any complement into it, and calls
' VirtualXML_ProcesaDocumento with a certificate, key and output file. It then reads results by
' index with VirtualXML_GetValue and releases the handle with VirtualXML_Free. Results come back
' as pointers that Marshal.PtrToStringUni reads as UTF-16 text, which is why InteropServices is
' imported. The cancellation and status handlers use no handle, map an integer code to a message
' and then show the result file.
Imports System.Runtime.InteropServices

''' <summary>
''' The handlers share no fields: each click builds, processes and frees its own handle, or makes a
''' single call, so buttons can be pressed in any order.
''' </summary>
Public Class Form1

    ''' <summary>
    ''' Builds a basic income CFDI with related documents, two concepts and transferred taxes,
    ''' writes it to ejemplo33.xml and shows either the error or the eight result values.
    ''' </summary>
    Private Sub btnGeneraCFDI33_Click(sender As Object, e As EventArgs) Handles btnGeneraCFDI33.Click
        Dim hXML As IntPtr = 0
        Dim Resultado As Integer = -1
        Dim msgCaption As String
        Dim msgResult As String
        Dim msgResults As String
        Dim i As Integer

        Const Formato As String = "3.3"

        ' The handle returned here is threaded through every later call and stays valid only until
        ' VirtualXML_Free at the end of the method.
        hXML = wrappers.VirtualXML_New(Formato)
        ' Credentials must be set on the handle before VirtualXML_ProcesaDocumento, since
        ' processing takes only the handle, certificate, key, password and output name.
        wrappers.VirtualXML_SetVirtualPACInfo(hXML, "<usuario_pac>", "<clave_pac>")               'Usuario/Clave para servicio de Timbrado de prueba

        ' The amounts are kept arithmetically consistent with the concepts below: 1000.00 minus
        ' the 50.00 discount plus 152.00 of transferred tax gives the 1102.00 passed here.
        wrappers.VirtualXML_SetComprobanteInfo_cfdi33(hXML, "A", "1", "%cb_date", "99", "Contado Comercial", "1000.00", "50.00", "MXN", "", "1102.00", "I", "PPD", "53050", "")
        ' The relation type is set once, and each following AddCfdiRelacionado call adds one UUID
        ' under it, four in total.
        wrappers.VirtualXML_SetCfdiRelacionados_cfdi33(hXML, "04")
        wrappers.VirtualXML_AddCfdiRelacionado_cfdi33(hXML, "FF93C8BE-AF7B-4FC5-8854-6DAE18CFB5B4")
        wrappers.VirtualXML_AddCfdiRelacionado_cfdi33(hXML, "D8E18C2F-2859-4927-A0F0-EA3E93642DDC")
        wrappers.VirtualXML_AddCfdiRelacionado_cfdi33(hXML, "BE1D4B47-E167-47A3-8049-70D4D43BCBE8")
        wrappers.VirtualXML_AddCfdiRelacionado_cfdi33(hXML, "FDBA380A-9732-4FB5-A6CB-5FB4BD831697")
        wrappers.VirtualXML_SetEmisorInfo_cfdi33(hXML, "AAA010101AAA", "Empresa de prueba SA de CV", "601")
        wrappers.VirtualXML_SetReceptorInfo_cfdi33(hXML, "REJ010101AB1", "Receptor Ejemplo SA de CV", "", "", "G01")
        ' First concept: 1 unit at 500.00 with no discount, so its tax base is 500.00 and 16
        ' percent gives the 80.00 passed on the next line.
        wrappers.VirtualXML_AddConcepto_cfdi33(hXML, "84111506", "SEF500", "1", "H87", "Timbre", "Paquete de 500 timbres fiscales", "500.00", "500.00", "")
        wrappers.VirtualXML_AddConceptoTraslado_cfdi33(hXML, "500.00", "002", "Tasa", "0.160000", "80.00")
        ' Second concept: 2 units at 250.00 make 500.00, less a 50.00 discount, so its tax base is
        ' 450.00 and 16 percent gives 72.00.
        wrappers.VirtualXML_AddConcepto_cfdi33(hXML, "84111506", "SEF250", "2", "H87", "Timbre", "Paquete de 500 timbres fiscales", "250.00", "500.00", "50.00")
        wrappers.VirtualXML_AddConceptoTraslado_cfdi33(hXML, "450.00", "002", "Tasa", "0.160000", "72.00")
        ' The document-level transferred total 152.00 is the sum of the two concept taxes, 80.00
        ' plus 72.00, and is repeated in the single AddTraslado that follows.
        wrappers.VirtualXML_SetImpuestosInfo_cfdi33(hXML, "152.00", "")
        wrappers.VirtualXML_AddTraslado_cfdi33(hXML, "002", "Tasa", "0.160000", "152.00")

        ' Processing uses the certificate and key files named here, resolved relative to the
        ' working directory, and the integer result decides which branch runs below.
        Resultado = wrappers.VirtualXML_ProcesaDocumento(hXML, "CSD_KIJ0906199R1.cer", "CSD_KIJ0906199R1.key", "12345678a", "ejemplo33.xml")
        msgCaption = "CFDI33 Basico ("

        ' Any non-zero result is treated as failure. Only zero leads to the loop that shows all
        ' eight values.
        If Resultado <> 0 Then
            ' On failure, value 1 becomes the dialog title and value 2 is appended to the message
            ' text.
            msgResult = Marshal.PtrToStringUni(wrappers.VirtualXML_GetValue(hXML, 1))
            msgResults = Marshal.PtrToStringUni(wrappers.VirtualXML_GetValue(hXML, 2))

            MessageBox.Show("Error en el CFDI: " & msgResults, msgResult, _
                            MessageBoxButtons.OK, MessageBoxIcon.Error)

        Else
            ' Indexes 1 to 8 are read one at a time, each shown in its own dialog, so the user
            ' clicks through eight boxes.
            For i = 1 To 8
                msgResults = Marshal.PtrToStringUni(wrappers.VirtualXML_GetValue(hXML, i))

                ' IIf returns Object and evaluates every branch, so the nested chain builds each
                ' candidate string and CType turns the chosen one back into String. For i = 3 the
                ' title becomes "CFDI33 Basico (3) - Certificado".
                msgResult = CType(IIf(i = 1, msgCaption & i.ToString() & ") - Resultado", _
                                      IIf(i = 2, msgCaption & i.ToString() & ") - Error", _
                                      IIf(i = 3, msgCaption & i.ToString() & ") - Certificado", _
                                      IIf(i = 4, msgCaption & i.ToString() & ") - Sello", _
                                      IIf(i = 5, msgCaption & i.ToString() & ") - Cadena", _
                                      IIf(i = 6, msgCaption & i.ToString() & ") - CertificadoSAT", _
                                      IIf(i = 7, msgCaption & i.ToString() & ") - SelloSAT", _
                                      IIf(i = 8, msgCaption & i.ToString() & ") - CadenaSAT", _
                                      msgCaption & i.ToString() & ") - ?")))))))), String)

                ' The value read for index i is the body, and the label built above is the title.
                MessageBox.Show(msgResults, msgResult, _
                                MessageBoxButtons.OK, MessageBoxIcon.Information)

            Next
        End If

        ' Runs after either branch, so the handle is released once per click. Nothing may use hXML
        ' after this call.
        wrappers.VirtualXML_Free(hXML)
    End Sub

    ''' <summary>
    ''' Builds a payroll CFDI with the Nomina 1.2 complement, writes it to salida.xml and reports
    ''' results the same way as the basic handler.
    ''' </summary>
    Private Sub btnGeneraHonorarios_Click(sender As Object, e As EventArgs) Handles btnGeneraHonorarios.Click
        Dim hXML As IntPtr
        Dim Resultado As Integer
        Dim msgCaption As String
        Dim msgResult As String
        Dim msgResults As String
        Dim i As Integer

        Const Formato As String = "3.3"

        hXML = wrappers.VirtualXML_New(Formato)
        wrappers.VirtualXML_SetVirtualPACInfo(hXML, "<usuario_pac>", "<clave_pac>")               'Usuario/Clave para servicio de Timbrado de prueba

        ' The comprobante total 1529.00 is 1652.00 of income minus 123.00 of deductions, both of
        ' which reappear in the concept and payroll calls below.
        wrappers.VirtualXML_SetComprobanteInfo_cfdi33(hXML, "A", "1", "%cb_date", "99", "", "1652.00", "123.00", "MXN", "", "1529.00", "N", "PUE", "53050", "")

        wrappers.VirtualXML_SetEmisorInfo_cfdi33(hXML, "AAA010101AAA", "VBNET Nomina12 con CFDI 33 SA de CV", "601")
        wrappers.VirtualXML_SetReceptorInfo_cfdi33(hXML, "PELJ800101AB1", "PEREZ LOPEZ JUAN", "", "", "P01")
        ' A single concept carries the full 1652.00 with 123.00 in the discount position,
        ' mirroring the payroll totals.
        wrappers.VirtualXML_AddConcepto_cfdi33(hXML, "84111505", "", "1", "ACT", "", "Pago de nómina", "1652.00", "1652.00", "123.00")

        'Datos de Complemento nomina 1.2
        wrappers.VirtualXML_SetNomina12(hXML, "O", "2017-01-20", "2017-01-16", "2017-01-22", "7", "1652.00", "123.00", "")
        ' Most issuer fields are left empty, and only the second argument is supplied.
        wrappers.VirtualXML_Nomina12SetEmisor(hXML, "", "C3910341106", "", "", "")
        wrappers.VirtualXML_Nomina12SetReceptor(hXML, "PELJ800101HDFRPN01", "11007002493", "2005-10-31", "P586W", "01", "", "04", "02", "1005", "PAILERIA", "AYUDANTE GENERAL", "4", "02", "002", "5256781005252593", "", "248.28", "MEX")
        ' The 1652.00 total matches the single SUELDO perception added next, with 0.00 in the last
        ' position.
        wrappers.VirtualXML_Nomina12SetPercepciones(hXML, "1652.00", "", "", "1652.00", "0.00")
        wrappers.VirtualXML_Nomina12AddPercepcion(hXML, "001", "101", "SUELDO", "1652.00", "0.00", "", "", "", "", "", "")
        ' The two deduction totals, 42.00 and 81.00, equal the two AddDeduccion amounts that
        ' follow, and together they make the 123.00 used above.
        wrappers.VirtualXML_Nomina12SetDeducciones(hXML, "42.00", "81.00")
        wrappers.VirtualXML_Nomina12AddDeduccion(hXML, "002", "201", "ISR SALARIOS", "81.00")
        wrappers.VirtualXML_Nomina12AddDeduccion(hXML, "001", "202", "IMSS", "42.00")

        ' The output goes to salida.xml, so each run of this handler overwrites the previous
        ' payroll output.
        Resultado = wrappers.VirtualXML_ProcesaDocumento(hXML, "CSD_KIJ0906199R1.cer", "CSD_KIJ0906199R1.key", "12345678a", "salida.xml")
        msgCaption = "CFDI33 Honorarios ("

        ' Same rule as the basic handler: non-zero means failure and shows only values 1 and 2.
        If Resultado <> 0 Then
            msgResult = Marshal.PtrToStringUni(wrappers.VirtualXML_GetValue(hXML, 1))
            msgResults = Marshal.PtrToStringUni(wrappers.VirtualXML_GetValue(hXML, 2))

            MessageBox.Show("Error en el CFDI: " & msgResults, msgResult, _
                            MessageBoxButtons.OK, MessageBoxIcon.Error)

        Else
            ' Success shows the same eight indexes, labelled with the "CFDI33 Honorarios ("
            ' prefix.
            For i = 1 To 8
                msgResults = Marshal.PtrToStringUni(wrappers.VirtualXML_GetValue(hXML, i))

                msgResult = CType(IIf(i = 1, msgCaption & i.ToString() & ") - Resultado", _
                                      IIf(i = 2, msgCaption & i.ToString() & ") - Error", _
                                      IIf(i = 3, msgCaption & i.ToString() & ") - Certificado", _
                                      IIf(i = 4, msgCaption & i.ToString() & ") - Sello", _
                                      IIf(i = 5, msgCaption & i.ToString() & ") - Cadena", _
                                      IIf(i = 6, msgCaption & i.ToString() & ") - CertificadoSAT", _
                                      IIf(i = 7, msgCaption & i.ToString() & ") - SelloSAT", _
                                      IIf(i = 8, msgCaption & i.ToString() & ") - CadenaSAT", _
                                      msgCaption & i.ToString() & ") - ?")))))))), String)

                MessageBox.Show(msgResults, msgResult, _
                                MessageBoxButtons.OK, MessageBoxIcon.Information)

            Next
        End If

        ' Releases the payroll handle after either branch.
        wrappers.VirtualXML_Free(hXML)
    End Sub

    ''' <summary>
    ''' Builds a payment CFDI with the Pagos 1.0 complement and four related UUIDs, writes it to
    ''' ejemplo33conpagos.xml and reports results the same way as the basic handler.
    ''' </summary>
    Private Sub btnGeneraPagos_Click(sender As Object, e As EventArgs) Handles btnGeneraPagos.Click
        Dim hXML As IntPtr
        Dim Resultado As Integer
        Dim msgCaption As String
        Dim msgResult As String
        Dim msgResults As String
        Dim i As Integer

        Const Formato As String = "3.3"

        hXML = wrappers.VirtualXML_New(Formato)
        wrappers.VirtualXML_SetVirtualPACInfo(hXML, "<usuario_pac>", "<clave_pac>")               'Usuario/Clave para servicio de Timbrado de prueba

        ' A payment document carries zero amounts and currency XXX at the comprobante level, and
        ' the paid amount lives only in the complement below.
        wrappers.VirtualXML_SetComprobanteInfo_cfdi33(hXML, "PAGO", "1", "%cb_date", "", "", "0", "", "XXX", "", "0", "P", "", "53050", "")
        wrappers.VirtualXML_SetCfdiRelacionados_cfdi33(hXML, "04")
        wrappers.VirtualXML_AddCfdiRelacionado_cfdi33(hXML, "FF93C8BE-AF7B-4FC5-8854-6DAE18CFB5B4")
        wrappers.VirtualXML_AddCfdiRelacionado_cfdi33(hXML, "D8E18C2F-2859-4927-A0F0-EA3E93642DDC")
        wrappers.VirtualXML_AddCfdiRelacionado_cfdi33(hXML, "BE1D4B47-E167-47A3-8049-70D4D43BCBE8")
        wrappers.VirtualXML_AddCfdiRelacionado_cfdi33(hXML, "FDBA380A-9732-4FB5-A6CB-5FB4BD831697")
        wrappers.VirtualXML_SetEmisorInfo_cfdi33(hXML, "AAA010101AAA", "Empresa de prueba SA de CV", "601")
        wrappers.VirtualXML_SetReceptorInfo_cfdi33(hXML, "REJ010101AB1", "Receptor Ejemplo SA de CV", "", "", "P01")
        ' A single concept with value 0 accompanies the payment, matching the zero totals set
        ' above.
        wrappers.VirtualXML_AddConcepto_cfdi33(hXML, "84111506", "", "1", "ACT", "", "Pago", "0", "0", "")

        'Complemento de Pagos 1.0
        wrappers.VirtualXML_SetPagos10(hXML)
        ' Records one payment of 1160.00 in MXN. The arguments continue onto the next line through
        ' the VB line-continuation character.
        wrappers.VirtualXML_Pagos10SetPago(hXML, "2017-05-31T12:00:00", "02", "MXN", "", "1160.00", "652", "BSM970519DU8", "", "123456780678065145", _
                                  "CFA950629CAA", "06514589532", "", "", "", "")    'Pagos
        ' Links the payment to the first UUID also listed in the related documents. The previous
        ' balance of 1160.00 minus the paid 1160.00 leaves the 0.00 passed last.
        wrappers.VirtualXML_Pagos10AddPagoDoctoRelacionado(hXML, "FF93C8BE-AF7B-4FC5-8854-6DAE18CFB5B4", "A", "434", "MXN", "", "PPD", "1", "1160.00", _
                                                  "1160.00", "0.00")      'Pago[] => DoctoRelacionado

        ' Processing follows the same rules as the other handlers, and the output file name is
        ' specific to this handler.
        Resultado = wrappers.VirtualXML_ProcesaDocumento(hXML, "CSD_KIJ0906199R1.cer", "CSD_KIJ0906199R1.key", "12345678a", "ejemplo33conpagos.xml")
        msgCaption = "CFDI33 Pagos ("

        If Resultado <> 0 Then
            msgResult = Marshal.PtrToStringUni(wrappers.VirtualXML_GetValue(hXML, 1))
            msgResults = Marshal.PtrToStringUni(wrappers.VirtualXML_GetValue(hXML, 2))

            MessageBox.Show("Error en el CFDI: " & msgResults, msgResult, _
                            MessageBoxButtons.OK, MessageBoxIcon.Error)

        Else
            For i = 1 To 8
                msgResults = Marshal.PtrToStringUni(wrappers.VirtualXML_GetValue(hXML, i))

                msgResult = CType(IIf(i = 1, msgCaption & i.ToString() & ") - Resultado", _
                                      IIf(i = 2, msgCaption & i.ToString() & ") - Error", _
                                      IIf(i = 3, msgCaption & i.ToString() & ") - Certificado", _
                                      IIf(i = 4, msgCaption & i.ToString() & ") - Sello", _
                                      IIf(i = 5, msgCaption & i.ToString() & ") - Cadena", _
                                      IIf(i = 6, msgCaption & i.ToString() & ") - CertificadoSAT", _
                                      IIf(i = 7, msgCaption & i.ToString() & ") - SelloSAT", _
                                      IIf(i = 8, msgCaption & i.ToString() & ") - CadenaSAT", _
                                      msgCaption & i.ToString() & ") - ?")))))))), String)

                MessageBox.Show(msgResults, msgResult, _
                                MessageBoxButtons.OK, MessageBoxIcon.Information)

            Next
        End If

        wrappers.VirtualXML_Free(hXML)
    End Sub

    ''' <summary>
    ''' Sends a cancellation request without building a handle, then explains the returned code and
    ''' shows the result file if one was written.
    ''' </summary>
    Private Sub btnCancelaCFDI_Click(sender As Object, e As EventArgs) Handles btnCancelaCFDI.Click
        Dim Resultado As Integer
        Dim logFilename As String
        Dim resFilename As String

        logFilename = "log.txt"
        resFilename = "resultados.ini"

        ' The result and log file names are passed to the call, which returns an integer code
        ' handled by the Select Case below.
        Resultado = wrappers.VirtualXML_CancelaCFDI("<usuario_pac>", "AAA010101AAA", "XAXX010101000", "258.62", "95EE622E-A3D5-427A-AB97-EFB6CBF1994D", "CSD_KIJ0906199R1.cer", "CSD_KIJ0906199R1.key", "12345678a", resFilename, logFilename, "")

        ' Five codes from -3 to 1 have their own messages, and anything else falls to the
        ' unexpected-value box. For example, 1 shows "Cancelacion en Proceso".
        Select Case Resultado
            Case -3
                MessageBox.Show(String.Format("ExitCode: {1}{0}Error en el proceso.", Environment.NewLine, Resultado), "Error", _
                                MessageBoxButtons.OK, MessageBoxIcon.Error)
            Case -2
                MessageBox.Show(String.Format("ExitCode: {1}{0}CFDI No encontrado", Environment.NewLine, Resultado), "NotFounded", _
                                MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Case -1
                MessageBox.Show(String.Format("ExitCode: {1}{0}CFDI Vigente No Cancelable", Environment.NewLine, Resultado), "No Cancelable", _
                                MessageBoxButtons.OK, MessageBoxIcon.Information)
            Case 0
                MessageBox.Show(String.Format("ExitCode: {1}{0}CFDI Cancelado (Con o sin aceptacion)", Environment.NewLine, Resultado), "Cancelado", _
                                MessageBoxButtons.OK, MessageBoxIcon.Information)
            Case 1
                MessageBox.Show(String.Format("ExitCode: {1}{0}CFDI Vigente, Cancelacion en Proceso (Con o sin aceptacion)", Environment.NewLine, Resultado), "Cancelacion en Proceso", _
                                MessageBoxButtons.OK, MessageBoxIcon.Information)
            Case Else
                MessageBox.Show(String.Format("ExitCode: {1}{0}CFDI ??? valor inesperado", Environment.NewLine, Resultado), "Valor Inesperado", _
                                MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Select

        ' The result file is displayed only when it exists, whatever code was returned above.
        If System.IO.File.Exists(resFilename) Then
            MessageBox.Show(System.IO.File.ReadAllText(resFilename), "Archivo de Resultados", _
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    ''' <summary>
    ''' Queries the status of a CFDI by issuer, receiver, total and UUID, and uses the same result
    ''' and log file names as the cancellation handler.
    ''' </summary>
    Private Sub btnGetStatusCFDI_Click(sender As Object, e As EventArgs) Handles btnGetStatusCFDI.Click
        Dim Resultado As Integer
        Dim logFilename As String
        Dim resFilename As String

        logFilename = "log.txt"
        resFilename = "resultados.ini"

        ' Unlike the cancellation call, no certificate, key or password is passed, because only
        ' identifying data is needed for the query.
        Resultado = wrappers.VirtualXML_GetStatusCFDI("<usuario_pac>", "AAA010101AAA", "VEME800513DU2", "5000.00", "D3DB77B4-C328-4B13-8162-1C0142C73213", resFilename, logFilename, "")

        ' The same integers mean different things here than in the cancellation handler. For
        ' example, -1 is shown as "Cancelado" here but as "No Cancelable" there, and 2 is valid
        ' only here.
        Select Case Resultado
            Case -3
                MessageBox.Show(String.Format("ExitCode: {1}{0}Error en el proceso.", Environment.NewLine, Resultado), "Error", _
                                MessageBoxButtons.OK, MessageBoxIcon.Error)
            Case -2
                MessageBox.Show(String.Format("ExitCode: {1}{0}CFDI No encontrado", Environment.NewLine, Resultado), "NotFounded", _
                                MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Case -1
                MessageBox.Show(String.Format("ExitCode: {1}{0}CFDI Cancelado (Con o sin aceptacion)", Environment.NewLine, Resultado), "Cancelado", _
                                MessageBoxButtons.OK, MessageBoxIcon.Information)
            Case 0
                MessageBox.Show(String.Format("ExitCode: {1}{0}CFDI Vigente, Cancelacion en Proceso (Con o sin aceptacion)", Environment.NewLine, Resultado), "Cancelacion en Proceso", _
                                MessageBoxButtons.OK, MessageBoxIcon.Information)
            Case 1
                MessageBox.Show(String.Format("ExitCode: {1}{0}CFDI Vigente No Cancelable", Environment.NewLine, Resultado), "No Cancelable", _
                                MessageBoxButtons.OK, MessageBoxIcon.Information)
            Case 2
                MessageBox.Show(String.Format("ExitCode: {1}{0}CFDI Vigente Cancelable (Con o sin aceptacion)", Environment.NewLine, Resultado), "Cancelable", _
                                MessageBoxButtons.OK, MessageBoxIcon.Information)
            Case Else
                MessageBox.Show(String.Format("ExitCode: {1}{0}CFDI ??? valor inesperado", Environment.NewLine, Resultado), "Valor Inesperado", _
                                MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Select

        ' Because both handlers share resultados.ini, the text shown is whatever the file holds
        ' when this line runs.
        If System.IO.File.Exists(resFilename) Then
            MessageBox.Show(System.IO.File.ReadAllText(resFilename), "Archivo de Resultados", _
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    ''' <summary>
    ''' Builds a transfer CFDI with the Carta Porte 1.0 complement, writes it to
    ''' CFDI33conCartaPorte.xml and reports results the same way as the basic handler.
    ''' </summary>
    Private Sub btnGeneraCartaPorte_Click(sender As Object, e As EventArgs) Handles btnGeneraCartaPorte.Click
        Dim hXML As IntPtr
        Dim Resultado As Integer
        Dim msgCaption As String
        Dim msgResult As String
        Dim msgResults As String
        Dim i As Integer

        Const Formato As String = "3.3"

        hXML = wrappers.VirtualXML_New(Formato)
        wrappers.VirtualXML_SetVirtualPACInfo(hXML, "<usuario_pac>", "<clave_pac>")               'Usuario/Clave para servicio de Timbrado de prueba

        ' A transfer document, type T, uses zero amounts and currency XXX, and the goods are
        ' described by the concepts and the complement rather than by prices.
        wrappers.VirtualXML_SetComprobanteInfo_cfdi33(hXML, "CP", "001", "%cb_date", "", "", "0", "0", "XXX", "", "0", "T", "", "02760", "")

        wrappers.VirtualXML_SetEmisorInfo_cfdi33(hXML, "KIJ0906199R1", "Empresa de Prueba, S.A. de C.V.", "601")
        wrappers.VirtualXML_SetReceptorInfo_cfdi33(hXML, "XAXX010101000", "Mi sucursal en Monterrey, S.A. de C.V.", "", "", "P01")       'USO CFDI
        ' The quantities 1 and 330 in these two concepts match the quantities given to the two
        ' mercancias below.
        wrappers.VirtualXML_AddConcepto_cfdi33(hXML, "12164502", "1158D10887", "1", "H87", "Pza", "Articulo 1", "0", "0", "")        'CFDI 3.3
        wrappers.VirtualXML_AddConcepto_cfdi33(hXML, "12164502", "1158D10887", "330", "H87", "Pza", "Articulo 2", "0", "0", "")       'CFDI 3.3

        'Datos de Complemento carta porte 1.0
        wrappers.VirtualXML_SetCartaPorte10(hXML, "No", "", "", "900")
        ' Two locations are added. The first carries the departure time, and the second carries
        ' 900 in its second argument, the same value passed to SetCartaPorte10 above, along with
        ' the arrival time.
        wrappers.VirtualXML_CartaPorte10AddUbicacion(hXML, "", "", "", "", "", "", "", "", "", "", "2021-07-06T10:00:00", "", "", "", "", "", "", "", "", "", "Soledad", "242", "", "0430", "02", "", "002", "DIF", "MEX", "02519")
        wrappers.VirtualXML_CartaPorte10AddUbicacion(hXML, "", "900", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "2021-07-06T14:00:00", "AV. DE LAS INDUSTRIAS", "518", "", "4331", "03", "", "021", "NLE", "MEX", "66062")
        ' The "2" passed here matches the two AddMercancia calls that follow.
        wrappers.VirtualXML_CartaPorte10SetMercancias(hXML, "", "", "", "2", "")
        ' Each mercancia repeats the product key, description, quantity and unit of its concept.
        ' The values 20 and 39.6 are the only other fields filled.
        wrappers.VirtualXML_CartaPorte10AddMercancia(hXML, "12164502", "", "Articulo 1", "1", "H87", "Pza", "", "", "", "", "", "20", "", "", "", "", "", "", "", "", "", "", "", "", "")
        wrappers.VirtualXML_CartaPorte10AddMercancia(hXML, "12164502", "", "Articulo 2", "330", "H87", "Pza", "", "", "", "", "", "39.6", "", "", "", "", "", "", "", "", "", "", "", "", "")
        wrappers.VirtualXML_CartaPorte10SetMercanciasAutotransporteFederal(hXML, "TPAF01", "0919dei0907201302100001002", "Qualitas Seguros de Autos", "7470035923", "C3", "204ES9", "2014", "", "", "", "")
        ' The transport-figure block is set before the operator is added to it.
        wrappers.VirtualXML_CartaPorte10SetFiguraTransporte(hXML, "01")
        wrappers.VirtualXML_CartaPorte10AddFiguraTransporteOperadores(hXML, "GORL800101CD2", "DF0J233524", "LUIS GOMEZ RUIZ", "", "", "", "", "", "", "", "", "", "", "", "")

        Resultado = wrappers.VirtualXML_ProcesaDocumento(hXML, "CSD_KIJ0906199R1.cer", "CSD_KIJ0906199R1.key", "12345678a", "CFDI33conCartaPorte.xml")
        msgCaption = "CFDI33 CartaPorte ("

        If Resultado <> 0 Then
            msgResult = Marshal.PtrToStringUni(wrappers.VirtualXML_GetValue(hXML, 1))
            msgResults = Marshal.PtrToStringUni(wrappers.VirtualXML_GetValue(hXML, 2))

            MessageBox.Show("Error en el CFDI: " & msgResults, msgResult, _
                            MessageBoxButtons.OK, MessageBoxIcon.Error)

        Else
            For i = 1 To 8
                msgResults = Marshal.PtrToStringUni(wrappers.VirtualXML_GetValue(hXML, i))

                msgResult = CType(IIf(i = 1, msgCaption & i.ToString() & ") - Resultado", _
                                      IIf(i = 2, msgCaption & i.ToString() & ") - Error", _
                                      IIf(i = 3, msgCaption & i.ToString() & ") - Certificado", _
                                      IIf(i = 4, msgCaption & i.ToString() & ") - Sello", _
                                      IIf(i = 5, msgCaption & i.ToString() & ") - Cadena", _
                                      IIf(i = 6, msgCaption & i.ToString() & ") - CertificadoSAT", _
                                      IIf(i = 7, msgCaption & i.ToString() & ") - SelloSAT", _
                                      IIf(i = 8, msgCaption & i.ToString() & ") - CadenaSAT", _
                                      msgCaption & i.ToString() & ") - ?")))))))), String)

                MessageBox.Show(msgResults, msgResult, _
                                MessageBoxButtons.OK, MessageBoxIcon.Information)

            Next
        End If

        wrappers.VirtualXML_Free(hXML)
    End Sub

    ''' <summary>
    ''' Builds an income freight CFDI with the Carta Porte 2.0 complement, writes it to
    ''' CFDI33conCartaPorte20.xml and reports results the same way as the basic handler.
    ''' </summary>
    Private Sub btnGeneraCartaPorte20_Click(sender As Object, e As EventArgs) Handles btnGeneraCartaPorte20.Click
        Dim hXML As IntPtr
        Dim Resultado As Integer
        Dim msgCaption As String
        Dim msgResult As String
        Dim msgResults As String
        Dim i As Integer

        Const Formato As String = "3.3"

        hXML = wrappers.VirtualXML_New(Formato)
        wrappers.VirtualXML_SetVirtualPACInfo(hXML, "<usuario_pac>", "<clave_pac>")               'Usuario/Clave para servicio de Timbrado de prueba

        ' The totals follow from the taxes below: a 25000.00 subtotal plus 4000.00 transferred
        ' minus 1000.00 withheld gives the 28000.00 passed here.
        wrappers.VirtualXML_SetComprobanteInfo_cfdi33(hXML, "RogueOne", "HNFK231", "%cb_date", "01", "", "25000.00", "", "MXN", "1", "28000.00", "I", "PUE", "06300", "")
        wrappers.VirtualXML_SetEmisorInfo_cfdi33(hXML, "KIJ0906199R1", "SW TRANSPORTES", "601")
        wrappers.VirtualXML_SetReceptorInfo_cfdi33(hXML, "AAA010101AAA", "SW SMARTERWEB", "", "", "G03")
        wrappers.VirtualXML_AddConcepto_cfdi33(hXML, "78101500", "01", "1", "E48", "SERVICIO", "FLETE", "25000.00", "25000.00", "")        'CFDI 3.3
        ' The 4 percent withholding on a 25000.00 base gives 1000.00, and the 16 percent transfer
        ' on the next line gives 4000.00.
        wrappers.VirtualXML_AddConceptoRetencion_cfdi33(hXML, "25000.00", "002", "Tasa", "0.040000", "1000.00")                          'CFDI 3.3
        wrappers.VirtualXML_AddConceptoTraslado_cfdi33(hXML, "25000.00", "002", "Tasa", "0.160000", "4000.00")                           'CFDI 3.3
        ' The document-level totals repeat the concept taxes, transferred 4000.00 and withheld
        ' 1000.00, each followed by its matching AddRetencion or AddTraslado line.
        wrappers.VirtualXML_SetImpuestosInfo_cfdi33(hXML, "4000.00", "1000.00")
        wrappers.VirtualXML_AddRetencion_cfdi33(hXML, "002", "1000.00")
        wrappers.VirtualXML_AddTraslado_cfdi33(hXML, "002", "Tasa", "0.160000", "4000.00")

        wrappers.VirtualXML_SetCartaPorte20(hXML, "No", "", "", "", "2")
        ' Three locations are defined: one origin with ID OR101010 and two destinations with IDs
        ' DE202020 and DE202021, each one hour apart.
        wrappers.VirtualXML_CartaPorte20AddUbicacion(hXML, "Origen", "OR101010", "EKU9003173C9", "", "", "", "", "", "", "2021-11-01T00:00:00", "", "", "calle", "211", "", "0347", "23", "casa blanca 1", "004", "COA", "MEX", "25350")
        wrappers.VirtualXML_CartaPorte20AddUbicacion(hXML, "Destino", "DE202020", "AAA010101AAA", "", "", "", "", "", "", "2021-11-01T01:00:00", "", "1", "calle", "214", "", "0347", "23", "casa blanca 2", "004", "COA", "MEX", "25350")
        wrappers.VirtualXML_CartaPorte20AddUbicacion(hXML, "Destino", "DE202021", "AAA010101AAA", "", "", "", "", "", "", "2021-11-01T02:00:00", "", "1", "calle", "220", "", "0347", "23", "casa blanca 3", "004", "COA", "MEX", "25350")
        ' The "2" here matches the two mercancias added next.
        wrappers.VirtualXML_CartaPorte20SetMercancias(hXML, "2.0", "XBX", "", "2", "")
        wrappers.VirtualXML_CartaPorte20AddMercancia(hXML, "11121900", "", "Productos de perfumería", "1.0", "XBX", "", "", "Sí", "1266", "4H2", "", "1.0", "", "", "", "", "", "", "", "", "")
        ' The calls are interleaved so that each quantity entry comes right after its mercancia.
        ' The first links OR101010 to DE202020, and the second, after the next mercancia, links
        ' OR101010 to DE202021.
        wrappers.VirtualXML_CartaPorte20AddMercanciaCantidadTransporta(hXML, "1", "OR101010", "DE202020", "")
        wrappers.VirtualXML_CartaPorte20AddMercancia(hXML, "11121900", "", "Productos de perfumería", "1.0", "XBX", "", "", "Sí", "1266", "4H2", "", "1.0", "", "", "", "", "", "", "", "", "")
        wrappers.VirtualXML_CartaPorte20AddMercanciaCantidadTransporta(hXML, "1", "OR101010", "DE202021", "")
        ' The vehicle, permit and insurance data are given once for the whole shipment.
        wrappers.VirtualXML_CartaPorte20SetMercanciasAutotransporte(hXML, "TPAF01", "NumPermisoSCT", "VL", "plac892", "2020", "SW Seguros", "123456789", "SW Seguros Ambientales", "123456789", "SW Seguros", "", "", "CTR003", "PAX1234", "", "")
        ' Three figures are added with types 01, 02 and 04, each with its own address.
        wrappers.VirtualXML_CartaPorte20AddFiguraTransporteTiposFigura(hXML, "01", "VAAM130719H60", "a234567890", "", "", "", "", "calle", "423", "", "0347", "23", "casa azul 1", "004", "COA", "MEX", "25350")
        wrappers.VirtualXML_CartaPorte20AddFiguraTransporteTiposFigura(hXML, "02", "VAAM130719H60", "", "", "", "", "PT01", "calle", "523", "", "0347", "23", "casa azul 2", "004", "COA", "MEX", "25350")
        ' This part code PT02 is added right after the type 02 figure, which itself passed PT01,
        ' so it follows that figure in the call order.
        wrappers.VirtualXML_CartaPorte20AddFiguraTransporteTiposFiguraPartesTransporte(hXML, "PT02")
        wrappers.VirtualXML_CartaPorte20AddFiguraTransporteTiposFigura(hXML, "04", "VAAM130719H60", "", "", "", "", "", "calle", "623", "", "0347", "23", "casa azul 3", "004", "COA", "MEX", "25350")

        ' Processing follows the same rules as the other generation handlers.
        Resultado = wrappers.VirtualXML_ProcesaDocumento(hXML, "CSD_KIJ0906199R1.cer", "CSD_KIJ0906199R1.key", "12345678a", "CFDI33conCartaPorte20.xml")
        msgCaption = "CFDI33 CartaPorte20 ("

        If Resultado <> 0 Then
            msgResult = Marshal.PtrToStringUni(wrappers.VirtualXML_GetValue(hXML, 1))
            msgResults = Marshal.PtrToStringUni(wrappers.VirtualXML_GetValue(hXML, 2))

            MessageBox.Show("Error en el CFDI: " & msgResults, msgResult, _
                            MessageBoxButtons.OK, MessageBoxIcon.Error)

        Else
            For i = 1 To 8
                msgResults = Marshal.PtrToStringUni(wrappers.VirtualXML_GetValue(hXML, i))

                msgResult = CType(IIf(i = 1, msgCaption & i.ToString() & ") - Resultado", _
                                      IIf(i = 2, msgCaption & i.ToString() & ") - Error", _
                                      IIf(i = 3, msgCaption & i.ToString() & ") - Certificado", _
                                      IIf(i = 4, msgCaption & i.ToString() & ") - Sello", _
                                      IIf(i = 5, msgCaption & i.ToString() & ") - Cadena", _
                                      IIf(i = 6, msgCaption & i.ToString() & ") - CertificadoSAT", _
                                      IIf(i = 7, msgCaption & i.ToString() & ") - SelloSAT", _
                                      IIf(i = 8, msgCaption & i.ToString() & ") - CadenaSAT", _
                                      msgCaption & i.ToString() & ") - ?")))))))), String)

                MessageBox.Show(msgResults, msgResult, _
                                MessageBoxButtons.OK, MessageBoxIcon.Information)

            Next
        End If

        ' Releases the Carta Porte 2.0 handle after either branch.
        wrappers.VirtualXML_Free(hXML)
    End Sub

End Class
