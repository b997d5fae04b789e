''' <summary>
''' Declares the entry points of one native library that builds documents behind an opaque handle.
''' VirtualXML_New returns an IntPtr, and every other declaration except VirtualXML_CancelaCFDI and
''' VirtualXML_GetStatusCFDI takes that value back as p, so comprobante, emisor, receptor, concepto,
''' tax, payment, payroll and carta porte data pile up in library state rather than in managed
''' objects. After the Set and Add calls, VirtualXML_ProcesaDocumento receives csd, key, password
''' and output file strings and returns an Integer, VirtualXML_GetValue reads a pointer chosen by an
''' Integer, and VirtualXML_Free takes the handle last. The Add calls carry no index of the parent
''' they belong to, so which node a detail joins is settled by call order inside the library. The
''' two handle-free functions are called on their own.
''' </summary>
Public Class wrappers
    ' dll info
    Public Const dllPath As String = "VirtualXML_1072.dll"

    ''' <summary>
    ''' Declare statements in a class are implicitly Shared, so they are called as
    ''' wrappers.VirtualXML_New without an instance. Unicode marshals each String as a UTF-16
    ''' null-terminated copy, and each Alias names the W-suffixed export actually bound. The Lib
    ''' clauses repeat the file name as literals instead of reading dllPath, so renaming the library
    ''' means editing every declaration. The library is found by bare name through the normal
    ''' Windows search and loaded on the first call; if it is absent, that call throws
    ''' DllNotFoundException. Nothing here checks the returned handle before it is reused as p.
    ''' </summary>
    Declare Unicode Function VirtualXML_New Lib "VirtualXML_1072.dll" Alias "VirtualXML_NewW" (ByVal szVersion As String) As IntPtr
	''' <summary>
	''' Like every Sub here, it returns nothing, so the caller gets no status from this step; any
	''' problem with the user or servidor strings can only show up in a later call that returns a
	''' value.
	''' </summary>
	Declare Unicode Sub VirtualXML_SetVirtualPACInfo Lib "VirtualXML_1072.dll" Alias "VirtualXML_SetVirtualPACInfoW" (ByVal p As IntPtr, ByVal user As String, ByVal servidor As String)
	''' <summary>
	''' Every amount and rate crosses as text, so formatting is the caller's job: a Decimal 1234.5
	''' formatted under a culture with a comma separator becomes "1234,5", while
	''' value.ToString("0.00", CultureInfo.InvariantCulture) gives "1234.50". Nothing reaches the
	''' library as a null pointer and "" as an empty wide string, so an unused optional field
	''' arrives as one of two different values.
	''' </summary>
	Declare Unicode Sub VirtualXML_SetComprobanteInfo_cfdi33 Lib "VirtualXML_1072.dll" Alias "VirtualXML_SetComprobanteInfo_cfdi33W" (ByVal p As IntPtr, ByVal Serie As String, ByVal Folio As String, ByVal Fecha As String, ByVal FormaPago As String, ByVal CondicionesDePago As String, ByVal SubTotal As String, ByVal Descuento As String, ByVal Moneda As String, ByVal TipoCambio As String, ByVal Total As String, ByVal TipoDeComprobante As String, ByVal MetodoPago As String, ByVal LugarExpedicion As String, ByVal Confirmacion As String)
	''' <summary>
	''' Sets only the relation type; the UUIDs come one per call from the next declaration.
	''' </summary>
	Declare Unicode Sub VirtualXML_SetCfdiRelacionados_cfdi33 Lib "VirtualXML_1072.dll" Alias "VirtualXML_SetCfdiRelacionados_cfdi33W" (ByVal p As IntPtr, ByVal TipoRelacion As String)
	''' <summary>
	''' Takes a UUID but no relation type or group index, so the library pairs it with whatever
	''' relation group the handle already holds; calling order decides that pairing.
	''' </summary>
	Declare Unicode Sub VirtualXML_AddCfdiRelacionado_cfdi33 Lib "VirtualXML_1072.dll" Alias "VirtualXML_AddCfdiRelacionado_cfdi33W" (ByVal p As IntPtr, ByVal UUID As String)
	Declare Unicode Sub VirtualXML_SetEmisorInfo_cfdi33 Lib "VirtualXML_1072.dll" Alias "VirtualXML_SetEmisorInfo_cfdi33W" (ByVal p As IntPtr, ByVal Rfc As String, ByVal Nombre As String, ByVal RegimenFiscal As String)
	Declare Unicode Sub VirtualXML_SetReceptorInfo_cfdi33 Lib "VirtualXML_1072.dll" Alias "VirtualXML_SetReceptorInfo_cfdi33W" (ByVal p As IntPtr, ByVal Rfc As String, ByVal Nombre As String, ByVal ResidenciaFiscal As String, ByVal NumRegIdTrib As String, ByVal UsoCFDI As String)
	''' <summary>
	''' Importe is passed alongside Cantidad and ValorUnitario rather than derived here: for
	''' Cantidad "2" and ValorUnitario "50.00" the caller computes and sends Importe "100.00". The
	''' declaration forwards all three unchanged.
	''' </summary>
	Declare Unicode Sub VirtualXML_AddConcepto_cfdi33 Lib "VirtualXML_1072.dll" Alias "VirtualXML_AddConcepto_cfdi33W" (ByVal p As IntPtr, ByVal ClaveProdServ As String, ByVal NoIdentificacion As String, ByVal Cantidad As String, ByVal ClaveUnidad As String, ByVal Unidad As String, ByVal Descripcion As String, ByVal ValorUnitario As String, ByVal Importe As String, ByVal Descuento As String)
	''' <summary>
	''' Carries no concepto index, so the tax attaches to a concepto chosen by call order inside the
	''' library. Its numbers are also caller-computed: a Base of "100.00" multiplied by a TasaOCuota
	''' of "0.160000" gives the Importe "16.00" that must be sent.
	''' </summary>
	Declare Unicode Sub VirtualXML_AddConceptoTraslado_cfdi33 Lib "VirtualXML_1072.dll" Alias "VirtualXML_AddConceptoTraslado_cfdi33W" (ByVal p As IntPtr, ByVal Base As String, ByVal Impuesto As String, ByVal TipoFactor As String, ByVal TasaOCuota As String, ByVal Importe As String)
	''' <summary>
	''' The totals are strings the caller adds up itself: two AddTraslado calls with Importe "16.00"
	''' and "8.00" correspond to TotalImpuestosTrasladados "24.00". No summing happens in this
	''' declaration.
	''' </summary>
	Declare Unicode Sub VirtualXML_SetImpuestosInfo_cfdi33 Lib "VirtualXML_1072.dll" Alias "VirtualXML_SetImpuestosInfo_cfdi33W" (ByVal p As IntPtr, ByVal TotalImpuestosTrasladados As String, ByVal TotalImpuestosRetenidos As String)
	''' <summary>
	''' Unlike AddConceptoTraslado, it takes no Base, only the tax, factor, rate and amount.
	''' </summary>
	Declare Unicode Sub VirtualXML_AddTraslado_cfdi33 Lib "VirtualXML_1072.dll" Alias "VirtualXML_AddTraslado_cfdi33W" (ByVal p As IntPtr, ByVal Impuesto As String, ByVal TipoFactor As String, ByVal TasaOCuota As String, ByVal Importe As String)
	''' <summary>
	''' This is the first call in the handle-based sequence whose declaration returns a value; its
	''' Integer is the only status the build sequence hands back, and its codes are not defined
	''' here. It needs the same handle that earlier calls filled, so it comes after them.
	''' </summary>
	Declare Unicode Function VirtualXML_ProcesaDocumento Lib "VirtualXML_1072.dll" Alias "VirtualXML_ProcesaDocumentoW" (ByVal p As IntPtr, ByVal csd As String, ByVal key As String, ByVal keypwd As String, ByVal outfile As String) As Integer
	''' <summary>
	''' Unicode only affects String parameters; the IntPtr result is not converted, so the caller
	''' must read it with System.Runtime.InteropServices.Marshal and must know its encoding and
	''' lifetime from the library. It takes p, so reading happens before VirtualXML_Free is called
	''' with that handle.
	''' </summary>
	Declare Unicode Function VirtualXML_GetValue Lib "VirtualXML_1072.dll" Alias "VirtualXML_GetValueW" (ByVal p As IntPtr, ByVal value As Integer) As IntPtr
	''' <summary>
	''' Does not touch the caller's variable: the IntPtr still holds the old value after this call,
	''' and nothing here stops it from being passed again.
	''' </summary>
	Declare Unicode Sub VirtualXML_Free Lib "VirtualXML_1072.dll" Alias "VirtualXML_FreeW" (ByVal p As IntPtr)
	''' <summary>
	''' Same five fields as AddConceptoTraslado and, like it, attaches by call order rather than by
	''' an explicit concepto index.
	''' </summary>
	Declare Unicode Sub VirtualXML_AddConceptoRetencion_cfdi33 Lib "VirtualXML_1072.dll" Alias "VirtualXML_AddConceptoRetencion_cfdi33W" (ByVal p As IntPtr, ByVal Base As String, ByVal Impuesto As String, ByVal TipoFactor As String, ByVal TasaOCuota As String, ByVal Importe As String)
	''' <summary>
	''' Takes only the tax and amount, two fields fewer than AddTraslado's four.
	''' </summary>
	Declare Unicode Sub VirtualXML_AddRetencion_cfdi33 Lib "VirtualXML_1072.dll" Alias "VirtualXML_AddRetencion_cfdi33W" (ByVal p As IntPtr, ByVal Impuesto As String, ByVal Importe As String)
	''' <summary>
	''' Takes nothing but the handle, so it can only act on state the library keeps; the payment
	''' details follow in Pagos10SetPago.
	''' </summary>
	Declare Unicode Sub VirtualXML_SetPagos10 Lib "VirtualXML_1072.dll" Alias "VirtualXML_SetPagos10W" (ByVal p As IntPtr)
	''' <summary>
	''' Fifteen positional String parameters mean swapping two arguments still compiles; passing
	''' them by name, such as FechaPago:=..., keeps the order checked by the compiler.
	''' </summary>
	Declare Unicode Sub VirtualXML_Pagos10SetPago Lib "VirtualXML_1072.dll" Alias "VirtualXML_Pagos10SetPagoW" (ByVal p As IntPtr, ByVal FechaPago As String, ByVal FormaDePagoP As String, ByVal MonedaP As String, ByVal TipoCambioP As String, ByVal Monto As String, ByVal NumOperacion As String, ByVal RfcEmisorCtaOrd As String, ByVal NomBancoOrdExt As String, ByVal CtaOrdenante As String, ByVal RfcEmisorCtaBen As String, ByVal CtaBeneficiario As String, ByVal TipoCadPago As String, ByVal CertPago As String, ByVal CadPago As String, ByVal SelloPago As String)
	''' <summary>
	''' Has no payment index, so each related document joins the payment the library last set.
	''' Balances are computed by the caller: ImpSaldoAnt "1000.00" minus ImpPagado "400.00" is sent
	''' as ImpSaldoInsoluto "600.00", and the declaration only forwards the three strings.
	''' </summary>
	Declare Unicode Sub VirtualXML_Pagos10AddPagoDoctoRelacionado Lib "VirtualXML_1072.dll" Alias "VirtualXML_Pagos10AddPagoDoctoRelacionadoW" (ByVal p As IntPtr, ByVal IdDocumento As String, ByVal Serie As String, ByVal Folio As String, ByVal MonedaDR As String, ByVal TipoCambioDR As String, ByVal MetodoDePagoDR As String, ByVal NumParcialidad As String, ByVal ImpSaldoAnt As String, ByVal ImpPagado As String, ByVal ImpSaldoInsoluto As String)
	''' <summary>
	''' Receives the payroll totals as already-summed strings before any percepcion or deduccion is
	''' added; nothing here recomputes them from the later Add calls.
	''' </summary>
	Declare Unicode Sub VirtualXML_SetNomina12 Lib "VirtualXML_1072.dll" Alias "VirtualXML_SetNomina12W" (ByVal p As IntPtr, ByVal TipoNomina As String, ByVal FechaPago As String, ByVal FechaInicialPago As String, ByVal FechaFinalPago As String, ByVal NumDiasPagados As String, ByVal TotalPercepciones As String, ByVal TotalDeducciones As String, ByVal TotalOtrosPagos As String)
	''' <summary>
	''' Same W-suffixed Alias pattern as the comprobante-level calls, unlike the payroll receptor,
	''' percepcion and deduccion declarations below.
	''' </summary>
	Declare Unicode Sub VirtualXML_Nomina12SetEmisor Lib "VirtualXML_1072.dll" Alias "VirtualXML_Nomina12SetEmisorW" (ByVal p As IntPtr, ByVal Curp As String, ByVal RegistroPatronal As String, ByVal RfcPatronOrigen As String, ByVal OrigenRecurso As String, ByVal MontoRecursoPropio As String)
	''' <summary>
	''' With no Alias, the declared name itself is the export looked up in the library. A name the
	''' library lacks throws EntryPointNotFoundException on the first call, not at load. Parameter
	''' names, including Antigüedad, never cross the boundary; only the position of the 18 strings
	''' matters.
	''' </summary>
	Declare Unicode Sub VirtualXML_Nomina12SetReceptor Lib "VirtualXML_1072.dll" (ByVal p As IntPtr, ByVal Curp As String, ByVal NumSeguridadSocial As String, ByVal FechaInicioRelLaboral As String, ByVal Antigüedad As String, ByVal TipoContrato As String, ByVal Sindicalizado As String, ByVal TipoJornada As String, ByVal TipoRegimen As String, ByVal NumEmpleado As String, ByVal Departamento As String, ByVal Puesto As String, ByVal RiesgoPuesto As String, ByVal PeriodicidadPago As String, ByVal Banco As String, ByVal CuentaBancaria As String, ByVal SalarioBaseCotApor As String, ByVal SalarioDiarioIntegrado As String, ByVal ClaveEntFed As String)
	''' <summary>
	''' The Alias equals the declared name without a W suffix, so it binds to the same export the
	''' missing-alias declarations would use.
	''' </summary>
	Declare Unicode Sub VirtualXML_Nomina12SetPercepciones Lib "VirtualXML_1072.dll" Alias "VirtualXML_Nomina12SetPercepciones" (ByVal p As IntPtr, ByVal TotalSueldos As String, ByVal TotalSeparacionIndemnizacion As String, ByVal TotalJubilacionPensionRetiro As String, ByVal TotalGravado As String, ByVal TotalExento As String)
	''' <summary>
	''' No Alias, so lookup uses this exact name; its eleven strings are positional like the rest.
	''' </summary>
	Declare Unicode Sub VirtualXML_Nomina12AddPercepcion Lib "VirtualXML_1072.dll" (ByVal p As IntPtr, ByVal TipoPercepcion As String, ByVal Clave As String, ByVal Concepto As String, ByVal ImporteGravado As String, ByVal ImporteExento As String, ByVal Dias As String, ByVal TipoHoras As String, ByVal HorasExtra As String, ByVal ImportePagado As String, ByVal ValorMercado As String, ByVal PrecioAlOtorgarse As String)
	''' <summary>
	''' No Alias; the two totals are caller-summed strings, as with the percepcion totals.
	''' </summary>
	Declare Unicode Sub VirtualXML_Nomina12SetDeducciones Lib "VirtualXML_1072.dll" (ByVal p As IntPtr, ByVal TotalOtrasDeducciones As String, ByVal TotalImpuestosRetenidos As String)
	''' <summary>
	''' No Alias and no parent index, so each deduccion goes to the deducciones the handle holds.
	''' </summary>
	Declare Unicode Sub VirtualXML_Nomina12AddDeduccion Lib "VirtualXML_1072.dll" (ByVal p As IntPtr, ByVal TipoDeduccion As String, ByVal Clave As String, ByVal Concepto As String, ByVal Importe As String)
    ''' <summary>
    ''' Takes no handle, so it needs no VirtualXML_New or VirtualXML_Free around it. outResult and
    ''' outLog are passed in as plain ByVal strings like the rest, and the Integer return is the
    ''' only value this signature hands back. reserved is still a required positional argument.
    ''' </summary>
    Declare Unicode Function VirtualXML_CancelaCFDI Lib "VirtualXML_1072.dll" Alias "VirtualXML_CancelaCFDIW" (ByVal usuario As String, ByVal rfcEmisor As String, ByVal rfcReceptor As String, ByVal Total As String, ByVal uuid As String, ByVal csdFilePath As String, ByVal keyFilePath As String, ByVal keypwd As String, ByVal outResult As String, ByVal outLog As String, ByVal reserved As String) As Integer
	''' <summary>
	''' Shares its first five parameters with VirtualXML_CancelaCFDI but takes no csd, key or
	''' password, and likewise returns only an Integer.
	''' </summary>
	Declare Unicode Function VirtualXML_GetStatusCFDI Lib "VirtualXML_1072.dll" Alias "VirtualXML_GetStatusCFDIW" (ByVal usuario As String, ByVal rfcEmisor As String, ByVal rfcReceptor As String, ByVal Total As String, ByVal uuid As String, ByVal outResult As String, ByVal outLog As String, ByVal reserved As String) As Integer
    ''' <summary>
    ''' Differs from VirtualXML_SetCartaPorte20 only by lacking PaisOrigenDestino; calls for the two
    ''' carta porte forms are not interchangeable even where their fields overlap.
    ''' </summary>
    Declare Unicode Sub VirtualXML_SetCartaPorte10 Lib "VirtualXML_1072.dll" Alias "VirtualXML_SetCartaPorte10W" (ByVal p As IntPtr, ByVal TranspInternac As String, ByVal EntradaSalidaMerc As String, ByVal ViaEntradaSalida As String, ByVal TotalDistRec As String)
	''' <summary>
	''' One call describes both ends of a leg, with separate origin and destination fields, but
	''' carries a single address block; the 2.0 form below instead takes one location per call.
	''' </summary>
	Declare Unicode Sub VirtualXML_CartaPorte10AddUbicacion Lib "VirtualXML_1072.dll" Alias "VirtualXML_CartaPorte10AddUbicacionW" (ByVal p As IntPtr, ByVal TipoEstacion As String, ByVal DistanciaRecorrida As String, ByVal IDOrigen As String, ByVal RFCRemitente As String, ByVal NombreRemitente As String, ByVal OrigenNumRegIdTrib As String, ByVal OrigenResidenciaFiscal As String, ByVal OrigenNumEstacion As String, ByVal OrigenNombreEstacion As String, ByVal OrigenNavegacionTrafico As String, ByVal FechaHoraSalida As String, ByVal IDDestino As String, ByVal RFCDestinatario As String, ByVal NombreDestinatario As String, ByVal DestinoNumRegIdTrib As String, ByVal DestinoResidenciaFiscal As String, ByVal DestinoNumEstacion As String, ByVal DestinoNombreEstacion As String, ByVal DestinoNavegacionTrafico As String, ByVal FechaHoraProgLlegada As String, ByVal Calle As String, ByVal NumeroExterior As String, ByVal NumeroInterior As String, ByVal Colonia As String, ByVal Localidad As String, ByVal Referencia As String, ByVal Municipio As String, ByVal Estado As String, ByVal Pais As String, ByVal CodigoPostal As String)
	Declare Unicode Sub VirtualXML_CartaPorte10SetMercancias Lib "VirtualXML_1072.dll" Alias "VirtualXML_CartaPorte10SetMercanciasW" (ByVal p As IntPtr, ByVal PesoBrutoTotal As String, ByVal UnidadPeso As String, ByVal PesoNetoTotal As String, ByVal NumTotalMercancias As String, ByVal CargoPorTasacion As String)
	''' <summary>
	''' The four fields after UUIDComercioExt are the same ones AddMercanciaCantidadTransporta
	''' takes, so one quantity entry travels inline with the mercancia and any more go through the
	''' next declaration.
	''' </summary>
	Declare Unicode Sub VirtualXML_CartaPorte10AddMercancia Lib "VirtualXML_1072.dll" Alias "VirtualXML_CartaPorte10AddMercanciaW" (ByVal p As IntPtr, ByVal BienesTransp As String, ByVal ClaveSTCC As String, ByVal Descripcion As String, ByVal Cantidad As String, ByVal ClaveUnidad As String, ByVal Unidad As String, ByVal Dimensiones As String, ByVal MaterialPeligroso As String, ByVal CveMaterialPeligroso As String, ByVal Embalaje As String, ByVal DescripEmbalaje As String, ByVal PesoEnKg As String, ByVal ValorMercancia As String, ByVal Moneda As String, ByVal FraccionArancelaria As String, ByVal UUIDComercioExt As String, ByVal CantidadTransportaCantidad As String, ByVal IDOrigen As String, ByVal IDDestino As String, ByVal CvesTransporte As String, ByVal UnidadPeso As String, ByVal PesoBruto As String, ByVal PesoNeto As String, ByVal PesoTara As String, ByVal NumPiezas As String)
	''' <summary>
	''' No mercancia index, so extra quantity entries attach to the mercancia chosen by call order.
	''' </summary>
	Declare Unicode Sub VirtualXML_CartaPorte10AddMercanciaCantidadTransporta Lib "VirtualXML_1072.dll" Alias "VirtualXML_CartaPorte10AddMercanciaCantidadTransportaW" (ByVal p As IntPtr, ByVal Cantidad As String, ByVal IDOrigen As String, ByVal IDDestino As String, ByVal CvesTransporte As String)
	''' <summary>
	''' Holds a single insurer and policy pair, where the 2.0 autotransporte call splits insurance
	''' into several pairs.
	''' </summary>
	Declare Unicode Sub VirtualXML_CartaPorte10SetMercanciasAutotransporteFederal Lib "VirtualXML_1072.dll" Alias "VirtualXML_CartaPorte10SetMercanciasAutotransporteFederalW" (ByVal p As IntPtr, ByVal PermSCT As String, ByVal NumPermisoSCT As String, ByVal NombreAseg As String, ByVal NumPolizaSeguro As String, ByVal ConfigVehicular As String, ByVal PlacaVM As String, ByVal AnioModeloVM As String, ByVal SubTipoRem1 As String, ByVal Placa1 As String, ByVal SubTipoRem2 As String, ByVal Placa2 As String)
	''' <summary>
	''' The last three parameters match
	''' VirtualXML_CartaPorte10AddMercanciasTransporteMaritimoContenedor, giving one container
	''' inline with the vessel data.
	''' </summary>
	Declare Unicode Sub VirtualXML_CartaPorte10SetMercanciasTransporteMaritimo Lib "VirtualXML_1072.dll" Alias "VirtualXML_CartaPorte10SetMercanciasTransporteMaritimoW" (ByVal p As IntPtr, ByVal PermSCT As String, ByVal NumPermisoSCT As String, ByVal NombreAseg As String, ByVal NumPolizaSeguro As String, ByVal TipoEmbarcacion As String, ByVal Matricula As String, ByVal NumeroOMI As String, ByVal AnioEmbarcacion As String, ByVal NombreEmbarc As String, ByVal NacionalidadEmbarc As String, ByVal UnidadesDeArqBruto As String, ByVal TipoCarga As String, ByVal NumCertITC As String, ByVal Eslora As String, ByVal Manga As String, ByVal Calado As String, ByVal LineaNaviera As String, ByVal NombreAgenteNaviero As String, ByVal NumAutorizacionNaviero As String, ByVal NumViaje As String, ByVal NumConocEmbarc As String, ByVal MatriculaContenedor As String, ByVal TipoContenedor As String, ByVal NumPrecinto As String)
	''' <summary>
	''' Adds further containers through the handle with no vessel or container index.
	''' </summary>
	Declare Unicode Sub VirtualXML_CartaPorte10AddMercanciasTransporteMaritimoContenedor Lib "VirtualXML_1072.dll" Alias "VirtualXML_CartaPorte10AddMercanciasTransporteMaritimoContenedorW" (ByVal p As IntPtr, ByVal MatriculaContenedor As String, ByVal TipoContenedor As String, ByVal NumPrecinto As String)
	Declare Unicode Sub VirtualXML_CartaPorte10SetMercanciasTransporteAereo Lib "VirtualXML_1072.dll" Alias "VirtualXML_CartaPorte10SetMercanciasTransporteAereoW" (ByVal p As IntPtr, ByVal PermSCT As String, ByVal NumPermisoSCT As String, ByVal MatriculaAeronave As String, ByVal NombreAseg As String, ByVal NumPolizaSeguro As String, ByVal NumeroGuia As String, ByVal LugarContrato As String, ByVal RFCTransportista As String, ByVal CodigoTransportista As String, ByVal NumRegIdTribTranspor As String, ByVal ResidenciaFiscalTranspor As String, ByVal NombreTransportista As String, ByVal RFCEmbarcador As String, ByVal NumRegIdTribEmbarc As String, ByVal ResidenciaFiscalEmbarc As String, ByVal NombreEmbarcador As String)
	''' <summary>
	''' Inline fields cover one derecho de paso, one carro and one contenedor; the three Add
	''' declarations after it take the same groups again for additional entries.
	''' </summary>
	Declare Unicode Sub VirtualXML_CartaPorte10SetMercanciasTransporteFerroviario Lib "VirtualXML_1072.dll" Alias "VirtualXML_CartaPorte10SetMercanciasTransporteFerroviarioW" (ByVal p As IntPtr, ByVal TipoDeServicio As String, ByVal NombreAseg As String, ByVal NumPolizaSeguro As String, ByVal Concesionario As String, ByVal TipoDerechoDePaso As String, ByVal KilometrajePagado As String, ByVal TipoCarro As String, ByVal MatriculaCarro As String, ByVal GuiaCarro As String, ByVal ToneladasNetasCarro As String, ByVal TipoContenedor As String, ByVal PesoContenedorVacio As String, ByVal PesoNetoMercancia As String)
	Declare Unicode Sub VirtualXML_CartaPorte10AddMercanciasTransporteFerroviarioDerechosDePaso Lib "VirtualXML_1072.dll" Alias "VirtualXML_CartaPorte10AddMercanciasTransporteFerroviarioDerechosDePasoW" (ByVal p As IntPtr, ByVal TipoDerechoDePaso As String, ByVal KilometrajePagado As String)
	Declare Unicode Sub VirtualXML_CartaPorte10AddMercanciasTransporteFerroviarioCarro Lib "VirtualXML_1072.dll" Alias "VirtualXML_CartaPorte10AddMercanciasTransporteFerroviarioCarroW" (ByVal p As IntPtr, ByVal TipoCarro As String, ByVal MatriculaCarro As String, ByVal GuiaCarro As String, ByVal ToneladasNetasCarro As String, ByVal TipoContenedor As String, ByVal PesoContenedorVacio As String, ByVal PesoNetoMercancia As String)
	''' <summary>
	''' Takes no carro index, so a contenedor attaches to the carro the library last received.
	''' </summary>
	Declare Unicode Sub VirtualXML_CartaPorte10AddMercanciasTransporteFerroviarioCarroContenedor Lib "VirtualXML_1072.dll" Alias "VirtualXML_CartaPorte10AddMercanciasTransporteFerroviarioCarroContenedorW" (ByVal p As IntPtr, ByVal TipoContenedor As String, ByVal PesoContenedorVacio As String, ByVal PesoNetoMercancia As String)
	Declare Unicode Sub VirtualXML_CartaPorte10SetFiguraTransporte Lib "VirtualXML_1072.dll" Alias "VirtualXML_CartaPorte10SetFiguraTransporteW" (ByVal p As IntPtr, ByVal CveTransporte As String)
	''' <summary>
	''' Has exactly the same parameter list as the next declaration, but binds to a different
	''' export; the compiler cannot catch a call to the wrong one.
	''' </summary>
	Declare Unicode Sub VirtualXML_CartaPorte10AddFiguraTransporteOperadores Lib "VirtualXML_1072.dll" Alias "VirtualXML_CartaPorte10AddFiguraTransporteOperadoresW" (ByVal p As IntPtr, ByVal RFCOperador As String, ByVal NumLicencia As String, ByVal NombreOperador As String, ByVal NumRegIdTribOperador As String, ByVal ResidenciaFiscalOperador As String, ByVal Calle As String, ByVal NumeroExterior As String, ByVal NumeroInterior As String, ByVal Colonia As String, ByVal Localidad As String, ByVal Referencia As String, ByVal Municipio As String, ByVal Estado As String, ByVal Pais As String, ByVal CodigoPostal As String)
	Declare Unicode Sub VirtualXML_CartaPorte10AddFiguraTransporteOperadoresOperador Lib "VirtualXML_1072.dll" Alias "VirtualXML_CartaPorte10AddFiguraTransporteOperadoresOperadorW" (ByVal p As IntPtr, ByVal RFCOperador As String, ByVal NumLicencia As String, ByVal NombreOperador As String, ByVal NumRegIdTribOperador As String, ByVal ResidenciaFiscalOperador As String, ByVal Calle As String, ByVal NumeroExterior As String, ByVal NumeroInterior As String, ByVal Colonia As String, ByVal Localidad As String, ByVal Referencia As String, ByVal Municipio As String, ByVal Estado As String, ByVal Pais As String, ByVal CodigoPostal As String)
	''' <summary>
	''' Propietario, arrendatario and notificado share one shape: RFC, name, foreign tax id,
	''' residence, then the same ten address fields.
	''' </summary>
	Declare Unicode Sub VirtualXML_CartaPorte10AddFiguraTransportePropietario Lib "VirtualXML_1072.dll" Alias "VirtualXML_CartaPorte10AddFiguraTransportePropietarioW" (ByVal p As IntPtr, ByVal RFCPropietario As String, ByVal NombrePropietario As String, ByVal NumRegIdTribPropietario As String, ByVal ResidenciaFiscalPropietario As String, ByVal Calle As String, ByVal NumeroExterior As String, ByVal NumeroInterior As String, ByVal Colonia As String, ByVal Localidad As String, ByVal Referencia As String, ByVal Municipio As String, ByVal Estado As String, ByVal Pais As String, ByVal CodigoPostal As String)
	Declare Unicode Sub VirtualXML_CartaPorte10AddFiguraTransporteArrendatario Lib "VirtualXML_1072.dll" Alias "VirtualXML_CartaPorte10AddFiguraTransporteArrendatarioW" (ByVal p As IntPtr, ByVal RFCArrendatario As String, ByVal NombreArrendatario As String, ByVal NumRegIdTribArrendatario As String, ByVal ResidenciaFiscalArrendatario As String, ByVal Calle As String, ByVal NumeroExterior As String, ByVal NumeroInterior As String, ByVal Colonia As String, ByVal Localidad As String, ByVal Referencia As String, ByVal Municipio As String, ByVal Estado As String, ByVal Pais As String, ByVal CodigoPostal As String)
	Declare Unicode Sub VirtualXML_CartaPorte10AddFiguraTransporteNotificado Lib "VirtualXML_1072.dll" Alias "VirtualXML_CartaPorte10AddFiguraTransporteNotificadoW" (ByVal p As IntPtr, ByVal RFCNotificado As String, ByVal NombreNotificado As String, ByVal NumRegIdTribNotificado As String, ByVal ResidenciaFiscalNotificado As String, ByVal Calle As String, ByVal NumeroExterior As String, ByVal NumeroInterior As String, ByVal Colonia As String, ByVal Localidad As String, ByVal Referencia As String, ByVal Municipio As String, ByVal Estado As String, ByVal Pais As String, ByVal CodigoPostal As String)
    ''' <summary>
    ''' Adds PaisOrigenDestino between EntradaSalidaMerc and ViaEntradaSalida, so positional calls
    ''' copied from the 1.0 form shift every later argument.
    ''' </summary>
    Declare Unicode Sub VirtualXML_SetCartaPorte20 Lib "VirtualXML_1072.dll" Alias "VirtualXML_SetCartaPorte20W" (ByVal p As IntPtr, ByVal TranspInternac As String, ByVal EntradaSalidaMerc As String, ByVal PaisOrigenDestino As String, ByVal ViaEntradaSalida As String, ByVal TotalDistRec As String)
	''' <summary>
	''' One location per call, with TipoUbicacion and IDUbicacion replacing the paired origin and
	''' destination fields of the 1.0 call.
	''' </summary>
	Declare Unicode Sub VirtualXML_CartaPorte20AddUbicacion Lib "VirtualXML_1072.dll" Alias "VirtualXML_CartaPorte20AddUbicacionW" (ByVal p As IntPtr, ByVal TipoUbicacion As String, ByVal IDUbicacion As String, ByVal RFCRemitenteDestinatario As String, ByVal NombreRemitenteDestinatario As String, ByVal NumRegIdTrib As String, ByVal ResidenciaFiscal As String, ByVal NumEstacion As String, ByVal NombreEstacion As String, ByVal NavegacionTrafico As String, ByVal FechaHoraSalidaLlegada As String, ByVal TipoEstacion As String, ByVal DistanciaRecorrida As String, ByVal Calle As String, ByVal NumeroExterior As String, ByVal NumeroInterior As String, ByVal Colonia As String, ByVal Localidad As String, ByVal Referencia As String, ByVal Municipio As String, ByVal Estado As String, ByVal Pais As String, ByVal CodigoPostal As String)
    Declare Unicode Sub VirtualXML_CartaPorte20SetMercancias Lib "VirtualXML_1072.dll" Alias "VirtualXML_CartaPorte20SetMercanciasW" (ByVal p As IntPtr, ByVal PesoBrutoTotal As String, ByVal UnidadPeso As String, ByVal PesoNetoTotal As String, ByVal NumTotalMercancias As String, ByVal CargoPorTasacion As String)
	''' <summary>
	''' Unlike the 1.0 form, it has no inline quantity fields, so every CantidadTransporta entry
	''' goes through VirtualXML_CartaPorte20AddMercanciaCantidadTransporta.
	''' </summary>
	Declare Unicode Sub VirtualXML_CartaPorte20AddMercancia Lib "VirtualXML_1072.dll" Alias "VirtualXML_CartaPorte20AddMercanciaW" (ByVal p As IntPtr, ByVal BienesTransp As String, ByVal ClaveSTCC As String, ByVal Descripcion As String, ByVal Cantidad As String, ByVal ClaveUnidad As String, ByVal Unidad As String, ByVal Dimensiones As String, ByVal MaterialPeligroso As String, ByVal CveMaterialPeligroso As String, ByVal Embalaje As String, ByVal DescripEmbalaje As String, ByVal PesoEnKg As String, ByVal ValorMercancia As String, ByVal Moneda As String, ByVal FraccionArancelaria As String, ByVal UUIDComercioExt As String, ByVal UnidadPesoMerc As String, ByVal PesoBruto As String, ByVal PesoNeto As String, ByVal PesoTara As String, ByVal NumPiezas As String)
	''' <summary>
	''' Pedimentos, guias and quantities carry no mercancia index and attach to the mercancia chosen
	''' by call order.
	''' </summary>
	Declare Unicode Sub VirtualXML_CartaPorte20AddMercanciaPedimentos Lib "VirtualXML_1072.dll" Alias "VirtualXML_CartaPorte20AddMercanciaPedimentosW" (ByVal p As IntPtr, ByVal Pedimento As String)
	Declare Unicode Sub VirtualXML_CartaPorte20AddMercanciaGuiasIdentificacion Lib "VirtualXML_1072.dll" Alias "VirtualXML_CartaPorte20AddMercanciaGuiasIdentificacionW" (ByVal p As IntPtr, ByVal NumeroGuiaIdentificacion As String, ByVal DescripGuiaIdentificacion As String, ByVal PesoGuiaIdentificacion As String)
	Declare Unicode Sub VirtualXML_CartaPorte20AddMercanciaCantidadTransporta Lib "VirtualXML_1072.dll" Alias "VirtualXML_CartaPorte20AddMercanciaCantidadTransportaW" (ByVal p As IntPtr, ByVal Cantidad As String, ByVal IDOrigen As String, ByVal IDDestino As String, ByVal CvesTransporte As String)
	''' <summary>
	''' Insurance arrives as three insurer-and-policy pairs plus PrimaSeguro, in place of the single
	''' pair in the 1.0 autotransporte call.
	''' </summary>
	Declare Unicode Sub VirtualXML_CartaPorte20SetMercanciasAutotransporte Lib "VirtualXML_1072.dll" Alias "VirtualXML_CartaPorte20SetMercanciasAutotransporteW" (ByVal p As IntPtr, ByVal PermSCT As String, ByVal NumPermisoSCT As String, ByVal ConfigVehicular As String, ByVal PlacaVM As String, ByVal AnioModeloVM As String, ByVal AseguraRespCivil As String, ByVal PolizaRespCivil As String, ByVal AseguraMedAmbiente As String, ByVal PolizaMedAmbiente As String, ByVal AseguraCarga As String, ByVal PolizaCarga As String, ByVal PrimaSeguro As String, ByVal SubTipoRem1 As String, ByVal Placa1 As String, ByVal SubTipoRem2 As String, ByVal Placa2 As String)
	Declare Unicode Sub VirtualXML_CartaPorte20SetMercanciasTransporteMaritimo Lib "VirtualXML_1072.dll" Alias "VirtualXML_CartaPorte20SetMercanciasTransporteMaritimoW" (ByVal p As IntPtr, ByVal PermSCT As String, ByVal NumPermisoSCT As String, ByVal NombreAseg As String, ByVal NumPolizaSeguro As String, ByVal TipoEmbarcacion As String, ByVal Matricula As String, ByVal NumeroOMI As String, ByVal AnioEmbarcacion As String, ByVal NombreEmbarc As String, ByVal NacionalidadEmbarc As String, ByVal UnidadesDeArqBruto As String, ByVal TipoCarga As String, ByVal NumCertITC As String, ByVal Eslora As String, ByVal Manga As String, ByVal Calado As String, ByVal LineaNaviera As String, ByVal NombreAgenteNaviero As String, ByVal NumAutorizacionNaviero As String, ByVal NumViaje As String, ByVal NumConocEmbarc As String, ByVal MatriculaContenedor As String, ByVal TipoContenedor As String, ByVal NumPrecinto As String)
	Declare Unicode Sub VirtualXML_CartaPorte20AddMercanciasTransporteMaritimoContenedor Lib "VirtualXML_1072.dll" Alias "VirtualXML_CartaPorte20AddMercanciasTransporteMaritimoContenedorW" (ByVal p As IntPtr, ByVal MatriculaContenedor As String, ByVal TipoContenedor As String, ByVal NumPrecinto As String)
	''' <summary>
	''' Drops the transportista fields present in the 1.0 aereo call, so its twelve strings do not
	''' line up with the sixteen there.
	''' </summary>
	Declare Unicode Sub VirtualXML_CartaPorte20SetMercanciasTransporteAereo Lib "VirtualXML_1072.dll" Alias "VirtualXML_CartaPorte20SetMercanciasTransporteAereoW" (ByVal p As IntPtr, ByVal PermSCT As String, ByVal NumPermisoSCT As String, ByVal MatriculaAeronave As String, ByVal NombreAseg As String, ByVal NumPolizaSeguro As String, ByVal NumeroGuia As String, ByVal LugarContrato As String, ByVal CodigoTransportista As String, ByVal RFCEmbarcador As String, ByVal NumRegIdTribEmbarc As String, ByVal ResidenciaFiscalEmbarc As String, ByVal NombreEmbarcador As String)
	''' <summary>
	''' Adds TipoDeTrafico and drops Concesionario compared with the 1.0 ferroviario call, while
	''' keeping the inline derecho, carro and contenedor groups.
	''' </summary>
	Declare Unicode Sub VirtualXML_CartaPorte20SetMercanciasTransporteFerroviario Lib "VirtualXML_1072.dll" Alias "VirtualXML_CartaPorte20SetMercanciasTransporteFerroviarioW" (ByVal p As IntPtr, ByVal TipoDeServicio As String, ByVal TipoDeTrafico As String, ByVal NombreAseg As String, ByVal NumPolizaSeguro As String, ByVal TipoDerechoDePaso As String, ByVal KilometrajePagado As String, ByVal TipoCarro As String, ByVal MatriculaCarro As String, ByVal GuiaCarro As String, ByVal ToneladasNetasCarro As String, ByVal TipoContenedor As String, ByVal PesoContenedorVacio As String, ByVal PesoNetoMercancia As String)
	Declare Unicode Sub VirtualXML_CartaPorte20AddMercanciasTransporteFerroviarioDerechosDePaso Lib "VirtualXML_1072.dll" Alias "VirtualXML_CartaPorte20AddMercanciasTransporteFerroviarioDerechosDePasoW" (ByVal p As IntPtr, ByVal TipoDerechoDePaso As String, ByVal KilometrajePagado As String)
	Declare Unicode Sub VirtualXML_CartaPorte20AddMercanciasTransporteFerroviarioCarro Lib "VirtualXML_1072.dll" Alias "VirtualXML_CartaPorte20AddMercanciasTransporteFerroviarioCarroW" (ByVal p As IntPtr, ByVal TipoCarro As String, ByVal MatriculaCarro As String, ByVal GuiaCarro As String, ByVal ToneladasNetasCarro As String, ByVal TipoContenedor As String, ByVal PesoContenedorVacio As String, ByVal PesoNetoMercancia As String)
	''' <summary>
	''' Like its 1.0 counterpart, a contenedor joins the carro last received through the handle.
	''' </summary>
	Declare Unicode Sub VirtualXML_CartaPorte20AddMercanciasTransporteFerroviarioCarroContenedor Lib "VirtualXML_1072.dll" Alias "VirtualXML_CartaPorte20AddMercanciasTransporteFerroviarioCarroContenedorW" (ByVal p As IntPtr, ByVal TipoContenedor As String, ByVal PesoContenedorVacio As String, ByVal PesoNetoMercancia As String)
	''' <summary>
	''' Each figura carries one ParteTransporte inline; the next declaration adds more to it.
	''' </summary>
	Declare Unicode Sub VirtualXML_CartaPorte20AddFiguraTransporteTiposFigura Lib "VirtualXML_1072.dll" Alias "VirtualXML_CartaPorte20AddFiguraTransporteTiposFiguraW" (ByVal p As IntPtr, ByVal TipoFigura As String, ByVal RFCFigura As String, ByVal NumLicencia As String, ByVal NombreFigura As String, ByVal NumRegIdTribFigura As String, ByVal ResidenciaFiscalFigura As String, ByVal ParteTransporte As String, ByVal Calle As String, ByVal NumeroExterior As String, ByVal NumeroInterior As String, ByVal Colonia As String, ByVal Localidad As String, ByVal Referencia As String, ByVal Municipio As String, ByVal Estado As String, ByVal Pais As String, ByVal CodigoPostal As String)
	''' <summary>
	''' Takes no figura index, so the extra parte joins the figura last added through the handle.
	''' </summary>
	Declare Unicode Sub VirtualXML_CartaPorte20AddFiguraTransporteTiposFiguraPartesTransporte Lib "VirtualXML_1072.dll" Alias "VirtualXML_CartaPorte20AddFiguraTransporteTiposFiguraPartesTransporteW" (ByVal p As IntPtr, ByVal ParteTransporte As String)
End Class
