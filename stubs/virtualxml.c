/*
 * Stand-in for VirtualXML_1072.dll, the native library that src/wrappers.vb declares, which cannot
 * be had here. Built as a Linux shared object under that same file name, it exports the entry
 * points that Form1 calls, under the names wrappers.vb binds: it builds the CFDI 3.3 document and
 * its complements, seals it with the CSD (OpenSSL's libcrypto) and writes it out. It also stands in
 * for the stamping service (PAC): it stamps with its own certificate and key, keeps a ledger of
 * what it stamped, and answers the cancel and status requests from that ledger. The setting
 * VIRTUALXML_PAC_DIR names the folder that holds pac.cer, pac.key and the ledger timbres.txt
 * (default: the working folder).
 */
#define _GNU_SOURCE
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <time.h>
#include <openssl/evp.h>
#include <openssl/pem.h>
#include <openssl/rand.h>
#include <openssl/x509.h>

/* Mono hands each String of these Declare statements (VB marshals them as VBByRefStr) as UTF-8,
   whatever their Unicode modifier; the strings handed back by GetValue are UTF-16. */
typedef char *S;

typedef struct attr { char *name, *value; struct attr *next; } attr;
typedef struct node { char *name; int rank; attr *attrs; struct node *kids, *next; } node;
typedef struct { node *root; char *user; uint16_t *val[9]; } doc;

#define PAC_PASSWORD "timbrado"
#define PAC_RFC "PSV010101AB1"

/* Each argument's value in a, and its name, as written in the parameter list, in names. */
#define FIELDS(...) const S a[] = {__VA_ARGS__}; static const char names[] = #__VA_ARGS__
#define FILL(el, groups) fill(el, names, a, sizeof a / sizeof *a, groups)

/* A copy of one argument. After the call Mono copies the buffer back into the caller's String,
   reading as many bytes as that String has UTF-16 units: where those bytes would end inside a
   character, which Mono cannot decode, the buffer is cut at the character's start. */
static char *arg(S s)
{
    if (!s) return strdup("");
    char *copy = strdup(s);
    size_t units = 0, end;
    for (const unsigned char *u = (const unsigned char *)s; *u; u++)
        if ((*u & 0xC0) != 0x80) units += *u >= 0xF0 ? 2 : 1;
    for (end = units; end && ((unsigned char)s[end] & 0xC0) == 0x80; end--) {}
    memset(s + end, 0, units - end);
    return copy;
}

static uint16_t *utf16(const char *s)
{
    uint16_t *o = malloc(2 * (strlen(s) + 1)), *q = o;
    for (const unsigned char *u = (const unsigned char *)s; *u;) {
        uint32_t c = *u++;
        int more = c >= 0xF0 ? 3 : c >= 0xE0 ? 2 : c >= 0xC0 ? 1 : 0;
        if (more) c &= 0x3F >> more;
        while (more-- && *u) c = c << 6 | (*u++ & 63);
        if (c >= 0x10000) { c -= 0x10000; *q++ = 0xD800 | c >> 10; *q++ = 0xDC00 | (c & 0x3FF); }
        else *q++ = c;
    }
    *q = 0;
    return o;
}

static void now(char out[20])
{
    time_t t = time(NULL);
    strftime(out, 20, "%Y-%m-%dT%H:%M:%S", localtime(&t));
}

static const char *get(node *n, const char *name)
{
    for (attr *a = n ? n->attrs : NULL; a; a = a->next)
        if (!strcmp(a->name, name)) return a->value;
    return "";
}

/* Sets an attribute, in place if it is there already, else last; takes value. */
static void set(node *n, const char *name, char *value)
{
    attr **a = &n->attrs;
    while (*a && strcmp((*a)->name, name)) a = &(*a)->next;
    if (!*a) {
        *a = calloc(1, sizeof **a);
        (*a)->name = strdup(name);
    }
    free((*a)->value);
    (*a)->value = value;
}

/* The last child of that name, or (fresh, or none there) a new one, placed after the children of
   its rank or lower so that the schema's order holds. A name without prefix takes the parent's. */
static node *child(node *parent, const char *name, int rank, int fresh)
{
    char full[96];
    if (strchr(name, ':')) snprintf(full, sizeof full, "%s", name);
    else snprintf(full, sizeof full, "%.*s%s", (int)(strchr(parent->name, ':') + 1 - parent->name), parent->name, name);
    node *found = NULL, **at = &parent->kids;
    for (node *k = parent->kids; k; k = k->next)
        if (!strcmp(k->name, full)) found = k;
    if (found && !fresh) return found;
    while (*at && (*at)->rank <= rank) at = &(*at)->next;
    node *n = calloc(1, sizeof *n);
    n->name = strdup(full);
    n->rank = rank;
    n->next = *at;
    *at = n;
    return n;
}

static const char *token(const char *s, const char *stop, char *out)
{
    size_t n = strcspn(s, stop);
    memcpy(out, s, n);
    out[n] = 0;
    s += n;
    return s + strspn(s, stop);
}

/* One attribute per non-empty argument, named after it. groups ("Group:FirstArg ...") sends the
   arguments from FirstArg on into a new child Group, named without the group's prefix; a child
   with no non-empty field is left out. The groups take ranks 1, 2, ... in the order given. */
static node *fill(node *el, const char *names, const S *a, int n, const char *groups)
{
    char name[64], next[64] = "", start[64] = "", group[64] = "";
    node *g = NULL;
    int rank = 0;
    if (groups) groups = token(token(groups, ":", next), " ", start);
    for (int i = 0; i < n; i++) {
        names = token(names, ", ", name);
        if (*start && !strcmp(name, start)) {
            strcpy(group, next);
            g = NULL;
            rank++;
            *start = 0;
            if (*groups) groups = token(token(groups, ":", next), " ", start);
        }
        char *v = arg(a[i]);
        if (!*v) { free(v); continue; }
        if (!*group) { set(el, name, v); continue; }
        if (!g) g = child(el, group, rank, 1);
        size_t k = strlen(group);
        set(g, strncmp(name, group, k) || !name[k] ? name : name + k, v);
    }
    return el;
}

static node *complement(doc *p, const char *name, const char *ns, const char *version)
{
    node *c = child(child(p->root, "Complemento", 6, 0), name, 0, 0);
    char decl[64];
    snprintf(decl, sizeof decl, "xmlns:%.*s", (int)(strchr(name, ':') - name), name);
    set(c, decl, strdup(ns));
    set(c, "Version", strdup(version));
    return c;
}

#define PAGOS complement(p, "pago10:Pagos", "http://www.sat.gob.mx/Pagos", "1.0")
#define NOMINA complement(p, "nomina12:Nomina", "http://www.sat.gob.mx/nomina12", "1.2")
#define CP10 complement(p, "cartaporte:CartaPorte", "http://www.sat.gob.mx/CartaPorte", "1.0")
#define CP20 complement(p, "cartaporte20:CartaPorte", "http://www.sat.gob.mx/CartaPorte20", "2.0")

static void free_node(node *n)
{
    while (n) {
        node *next = n->next;
        for (attr *a = n->attrs, *b; a; a = b) { b = a->next; free(a->name); free(a->value); free(a); }
        free_node(n->kids);
        free(n->name);
        free(n);
        n = next;
    }
}

/* ---- The document ---- */

doc *VirtualXML_NewW(S szVersion)
{
    doc *p = calloc(1, sizeof *p);
    p->root = calloc(1, sizeof *p->root);
    p->root->name = strdup("cfdi:Comprobante");
    set(p->root, "xmlns:cfdi", strdup("http://www.sat.gob.mx/cfd/3"));
    set(p->root, "Version", arg(szVersion));
    return p;
}

void VirtualXML_SetVirtualPACInfoW(doc *p, S user, S servidor)
{
    (void)servidor;
    free(p->user);
    p->user = arg(user);
}

void VirtualXML_FreeW(doc *p)
{
    free_node(p->root);
    free(p->user);
    for (int i = 0; i < 9; i++) free(p->val[i]);
    free(p);
}

void VirtualXML_SetComprobanteInfo_cfdi33W(doc *p, S Serie, S Folio, S Fecha, S FormaPago, S CondicionesDePago, S SubTotal, S Descuento, S Moneda, S TipoCambio, S Total, S TipoDeComprobante, S MetodoPago, S LugarExpedicion, S Confirmacion)
{
    FIELDS(Serie, Folio, Fecha, FormaPago, CondicionesDePago, SubTotal, Descuento, Moneda, TipoCambio, Total, TipoDeComprobante, MetodoPago, LugarExpedicion, Confirmacion);
    FILL(p->root, NULL);
    if (!strcmp(get(p->root, "Fecha"), "%cb_date")) {
        char t[20];
        now(t);
        set(p->root, "Fecha", strdup(t));
    }
}

void VirtualXML_SetCfdiRelacionados_cfdi33W(doc *p, S TipoRelacion)
{
    FIELDS(TipoRelacion);
    FILL(child(p->root, "CfdiRelacionados", 1, 0), NULL);
}

void VirtualXML_AddCfdiRelacionado_cfdi33W(doc *p, S UUID)
{
    FIELDS(UUID);
    FILL(child(child(p->root, "CfdiRelacionados", 1, 0), "CfdiRelacionado", 0, 1), NULL);
}

void VirtualXML_SetEmisorInfo_cfdi33W(doc *p, S Rfc, S Nombre, S RegimenFiscal)
{
    FIELDS(Rfc, Nombre, RegimenFiscal);
    FILL(child(p->root, "Emisor", 2, 0), NULL);
}

void VirtualXML_SetReceptorInfo_cfdi33W(doc *p, S Rfc, S Nombre, S ResidenciaFiscal, S NumRegIdTrib, S UsoCFDI)
{
    FIELDS(Rfc, Nombre, ResidenciaFiscal, NumRegIdTrib, UsoCFDI);
    FILL(child(p->root, "Receptor", 3, 0), NULL);
}

void VirtualXML_AddConcepto_cfdi33W(doc *p, S ClaveProdServ, S NoIdentificacion, S Cantidad, S ClaveUnidad, S Unidad, S Descripcion, S ValorUnitario, S Importe, S Descuento)
{
    FIELDS(ClaveProdServ, NoIdentificacion, Cantidad, ClaveUnidad, Unidad, Descripcion, ValorUnitario, Importe, Descuento);
    FILL(child(child(p->root, "Conceptos", 4, 0), "Concepto", 0, 1), NULL);
}

/* The taxes of the last Concepto: Traslados before Retenciones. */
static node *concepto_impuestos(doc *p, const char *group, int rank)
{
    return child(child(child(child(p->root, "Conceptos", 4, 0), "Concepto", 0, 0), "Impuestos", 1, 0), group, rank, 0);
}

void VirtualXML_AddConceptoTraslado_cfdi33W(doc *p, S Base, S Impuesto, S TipoFactor, S TasaOCuota, S Importe)
{
    FIELDS(Base, Impuesto, TipoFactor, TasaOCuota, Importe);
    FILL(child(concepto_impuestos(p, "Traslados", 1), "Traslado", 0, 1), NULL);
}

void VirtualXML_AddConceptoRetencion_cfdi33W(doc *p, S Base, S Impuesto, S TipoFactor, S TasaOCuota, S Importe)
{
    FIELDS(Base, Impuesto, TipoFactor, TasaOCuota, Importe);
    FILL(child(concepto_impuestos(p, "Retenciones", 2), "Retencion", 0, 1), NULL);
}

void VirtualXML_SetImpuestosInfo_cfdi33W(doc *p, S TotalImpuestosTrasladados, S TotalImpuestosRetenidos)
{
    FIELDS(TotalImpuestosTrasladados, TotalImpuestosRetenidos);
    FILL(child(p->root, "Impuestos", 5, 0), NULL);
}

/* The comprobante's own taxes: Retenciones before Traslados. */
void VirtualXML_AddTraslado_cfdi33W(doc *p, S Impuesto, S TipoFactor, S TasaOCuota, S Importe)
{
    FIELDS(Impuesto, TipoFactor, TasaOCuota, Importe);
    FILL(child(child(child(p->root, "Impuestos", 5, 0), "Traslados", 2, 0), "Traslado", 0, 1), NULL);
}

void VirtualXML_AddRetencion_cfdi33W(doc *p, S Impuesto, S Importe)
{
    FIELDS(Impuesto, Importe);
    FILL(child(child(child(p->root, "Impuestos", 5, 0), "Retenciones", 1, 0), "Retencion", 0, 1), NULL);
}

/* ---- Pagos 1.0 ---- */

void VirtualXML_SetPagos10W(doc *p)
{
    PAGOS;
}

void VirtualXML_Pagos10SetPagoW(doc *p, S FechaPago, S FormaDePagoP, S MonedaP, S TipoCambioP, S Monto, S NumOperacion, S RfcEmisorCtaOrd, S NomBancoOrdExt, S CtaOrdenante, S RfcEmisorCtaBen, S CtaBeneficiario, S TipoCadPago, S CertPago, S CadPago, S SelloPago)
{
    FIELDS(FechaPago, FormaDePagoP, MonedaP, TipoCambioP, Monto, NumOperacion, RfcEmisorCtaOrd, NomBancoOrdExt, CtaOrdenante, RfcEmisorCtaBen, CtaBeneficiario, TipoCadPago, CertPago, CadPago, SelloPago);
    FILL(child(PAGOS, "Pago", 0, 1), NULL);
}

void VirtualXML_Pagos10AddPagoDoctoRelacionadoW(doc *p, S IdDocumento, S Serie, S Folio, S MonedaDR, S TipoCambioDR, S MetodoDePagoDR, S NumParcialidad, S ImpSaldoAnt, S ImpPagado, S ImpSaldoInsoluto)
{
    FIELDS(IdDocumento, Serie, Folio, MonedaDR, TipoCambioDR, MetodoDePagoDR, NumParcialidad, ImpSaldoAnt, ImpPagado, ImpSaldoInsoluto);
    FILL(child(child(PAGOS, "Pago", 0, 0), "DoctoRelacionado", 1, 1), NULL);
}

/* ---- Nomina 1.2 ---- */

void VirtualXML_SetNomina12W(doc *p, S TipoNomina, S FechaPago, S FechaInicialPago, S FechaFinalPago, S NumDiasPagados, S TotalPercepciones, S TotalDeducciones, S TotalOtrosPagos)
{
    FIELDS(TipoNomina, FechaPago, FechaInicialPago, FechaFinalPago, NumDiasPagados, TotalPercepciones, TotalDeducciones, TotalOtrosPagos);
    FILL(NOMINA, NULL);
}

void VirtualXML_Nomina12SetEmisorW(doc *p, S Curp, S RegistroPatronal, S RfcPatronOrigen, S OrigenRecurso, S MontoRecursoPropio)
{
    FIELDS(Curp, RegistroPatronal, RfcPatronOrigen, OrigenRecurso, MontoRecursoPropio);
    FILL(child(NOMINA, "Emisor", 1, 0), NULL);
}

void VirtualXML_Nomina12SetReceptor(doc *p, S Curp, S NumSeguridadSocial, S FechaInicioRelLaboral, S Antigüedad, S TipoContrato, S Sindicalizado, S TipoJornada, S TipoRegimen, S NumEmpleado, S Departamento, S Puesto, S RiesgoPuesto, S PeriodicidadPago, S Banco, S CuentaBancaria, S SalarioBaseCotApor, S SalarioDiarioIntegrado, S ClaveEntFed)
{
    FIELDS(Curp, NumSeguridadSocial, FechaInicioRelLaboral, Antigüedad, TipoContrato, Sindicalizado, TipoJornada, TipoRegimen, NumEmpleado, Departamento, Puesto, RiesgoPuesto, PeriodicidadPago, Banco, CuentaBancaria, SalarioBaseCotApor, SalarioDiarioIntegrado, ClaveEntFed);
    FILL(child(NOMINA, "Receptor", 2, 0), NULL);
}

void VirtualXML_Nomina12SetPercepciones(doc *p, S TotalSueldos, S TotalSeparacionIndemnizacion, S TotalJubilacionPensionRetiro, S TotalGravado, S TotalExento)
{
    FIELDS(TotalSueldos, TotalSeparacionIndemnizacion, TotalJubilacionPensionRetiro, TotalGravado, TotalExento);
    FILL(child(NOMINA, "Percepciones", 3, 0), NULL);
}

void VirtualXML_Nomina12AddPercepcion(doc *p, S TipoPercepcion, S Clave, S Concepto, S ImporteGravado, S ImporteExento, S Dias, S TipoHoras, S HorasExtra, S ImportePagado, S ValorMercado, S PrecioAlOtorgarse)
{
    FIELDS(TipoPercepcion, Clave, Concepto, ImporteGravado, ImporteExento, Dias, TipoHoras, HorasExtra, ImportePagado, ValorMercado, PrecioAlOtorgarse);
    FILL(child(child(NOMINA, "Percepciones", 3, 0), "Percepcion", 0, 1), NULL);
}

void VirtualXML_Nomina12SetDeducciones(doc *p, S TotalOtrasDeducciones, S TotalImpuestosRetenidos)
{
    FIELDS(TotalOtrasDeducciones, TotalImpuestosRetenidos);
    FILL(child(NOMINA, "Deducciones", 4, 0), NULL);
}

void VirtualXML_Nomina12AddDeduccion(doc *p, S TipoDeduccion, S Clave, S Concepto, S Importe)
{
    FIELDS(TipoDeduccion, Clave, Concepto, Importe);
    FILL(child(child(NOMINA, "Deducciones", 4, 0), "Deduccion", 0, 1), NULL);
}

/* ---- Carta Porte 1.0 and 2.0 ---- */

static void remolque(node *el, int rank, S SubTipoRem, S Placa)
{
    FIELDS(SubTipoRem, Placa);
    if ((SubTipoRem && *SubTipoRem) || (Placa && *Placa))
        FILL(child(child(el, "Remolques", rank, 0), "Remolque", 0, 1), NULL);
}

void VirtualXML_SetCartaPorte10W(doc *p, S TranspInternac, S EntradaSalidaMerc, S ViaEntradaSalida, S TotalDistRec)
{
    FIELDS(TranspInternac, EntradaSalidaMerc, ViaEntradaSalida, TotalDistRec);
    FILL(CP10, NULL);
}

void VirtualXML_CartaPorte10AddUbicacionW(doc *p, S TipoEstacion, S DistanciaRecorrida, S IDOrigen, S RFCRemitente, S NombreRemitente, S OrigenNumRegIdTrib, S OrigenResidenciaFiscal, S OrigenNumEstacion, S OrigenNombreEstacion, S OrigenNavegacionTrafico, S FechaHoraSalida, S IDDestino, S RFCDestinatario, S NombreDestinatario, S DestinoNumRegIdTrib, S DestinoResidenciaFiscal, S DestinoNumEstacion, S DestinoNombreEstacion, S DestinoNavegacionTrafico, S FechaHoraProgLlegada, S Calle, S NumeroExterior, S NumeroInterior, S Colonia, S Localidad, S Referencia, S Municipio, S Estado, S Pais, S CodigoPostal)
{
    FIELDS(TipoEstacion, DistanciaRecorrida, IDOrigen, RFCRemitente, NombreRemitente, OrigenNumRegIdTrib, OrigenResidenciaFiscal, OrigenNumEstacion, OrigenNombreEstacion, OrigenNavegacionTrafico, FechaHoraSalida, IDDestino, RFCDestinatario, NombreDestinatario, DestinoNumRegIdTrib, DestinoResidenciaFiscal, DestinoNumEstacion, DestinoNombreEstacion, DestinoNavegacionTrafico, FechaHoraProgLlegada, Calle, NumeroExterior, NumeroInterior, Colonia, Localidad, Referencia, Municipio, Estado, Pais, CodigoPostal);
    FILL(child(child(CP10, "Ubicaciones", 1, 0), "Ubicacion", 0, 1), "Origen:IDOrigen Destino:IDDestino Domicilio:Calle");
}

void VirtualXML_CartaPorte10SetMercanciasW(doc *p, S PesoBrutoTotal, S UnidadPeso, S PesoNetoTotal, S NumTotalMercancias, S CargoPorTasacion)
{
    FIELDS(PesoBrutoTotal, UnidadPeso, PesoNetoTotal, NumTotalMercancias, CargoPorTasacion);
    FILL(child(CP10, "Mercancias", 2, 0), NULL);
}

void VirtualXML_CartaPorte10AddMercanciaW(doc *p, S BienesTransp, S ClaveSTCC, S Descripcion, S Cantidad, S ClaveUnidad, S Unidad, S Dimensiones, S MaterialPeligroso, S CveMaterialPeligroso, S Embalaje, S DescripEmbalaje, S PesoEnKg, S ValorMercancia, S Moneda, S FraccionArancelaria, S UUIDComercioExt, S CantidadTransportaCantidad, S IDOrigen, S IDDestino, S CvesTransporte, S UnidadPeso, S PesoBruto, S PesoNeto, S PesoTara, S NumPiezas)
{
    FIELDS(BienesTransp, ClaveSTCC, Descripcion, Cantidad, ClaveUnidad, Unidad, Dimensiones, MaterialPeligroso, CveMaterialPeligroso, Embalaje, DescripEmbalaje, PesoEnKg, ValorMercancia, Moneda, FraccionArancelaria, UUIDComercioExt, CantidadTransportaCantidad, IDOrigen, IDDestino, CvesTransporte, UnidadPeso, PesoBruto, PesoNeto, PesoTara, NumPiezas);
    FILL(child(child(CP10, "Mercancias", 2, 0), "Mercancia", 1, 1), "CantidadTransporta:CantidadTransportaCantidad DetalleMercancia:UnidadPeso");
}

void VirtualXML_CartaPorte10SetMercanciasAutotransporteFederalW(doc *p, S PermSCT, S NumPermisoSCT, S NombreAseg, S NumPolizaSeguro, S ConfigVehicular, S PlacaVM, S AnioModeloVM, S SubTipoRem1, S Placa1, S SubTipoRem2, S Placa2)
{
    FIELDS(PermSCT, NumPermisoSCT, NombreAseg, NumPolizaSeguro, ConfigVehicular, PlacaVM, AnioModeloVM);
    node *el = FILL(child(child(CP10, "Mercancias", 2, 0), "AutotransporteFederal", 2, 0), "IdentificacionVehicular:ConfigVehicular");
    remolque(el, 2, SubTipoRem1, Placa1);
    remolque(el, 2, SubTipoRem2, Placa2);
}

void VirtualXML_CartaPorte10SetFiguraTransporteW(doc *p, S CveTransporte)
{
    FIELDS(CveTransporte);
    FILL(child(CP10, "FiguraTransporte", 3, 0), NULL);
}

void VirtualXML_CartaPorte10AddFiguraTransporteOperadoresW(doc *p, S RFCOperador, S NumLicencia, S NombreOperador, S NumRegIdTribOperador, S ResidenciaFiscalOperador, S Calle, S NumeroExterior, S NumeroInterior, S Colonia, S Localidad, S Referencia, S Municipio, S Estado, S Pais, S CodigoPostal)
{
    FIELDS(RFCOperador, NumLicencia, NombreOperador, NumRegIdTribOperador, ResidenciaFiscalOperador, Calle, NumeroExterior, NumeroInterior, Colonia, Localidad, Referencia, Municipio, Estado, Pais, CodigoPostal);
    FILL(child(child(child(CP10, "FiguraTransporte", 3, 0), "Operadores", 1, 0), "Operador", 0, 1), "Domicilio:Calle");
}

void VirtualXML_SetCartaPorte20W(doc *p, S TranspInternac, S EntradaSalidaMerc, S PaisOrigenDestino, S ViaEntradaSalida, S TotalDistRec)
{
    FIELDS(TranspInternac, EntradaSalidaMerc, PaisOrigenDestino, ViaEntradaSalida, TotalDistRec);
    FILL(CP20, NULL);
}

void VirtualXML_CartaPorte20AddUbicacionW(doc *p, S TipoUbicacion, S IDUbicacion, S RFCRemitenteDestinatario, S NombreRemitenteDestinatario, S NumRegIdTrib, S ResidenciaFiscal, S NumEstacion, S NombreEstacion, S NavegacionTrafico, S FechaHoraSalidaLlegada, S TipoEstacion, S DistanciaRecorrida, S Calle, S NumeroExterior, S NumeroInterior, S Colonia, S Localidad, S Referencia, S Municipio, S Estado, S Pais, S CodigoPostal)
{
    FIELDS(TipoUbicacion, IDUbicacion, RFCRemitenteDestinatario, NombreRemitenteDestinatario, NumRegIdTrib, ResidenciaFiscal, NumEstacion, NombreEstacion, NavegacionTrafico, FechaHoraSalidaLlegada, TipoEstacion, DistanciaRecorrida, Calle, NumeroExterior, NumeroInterior, Colonia, Localidad, Referencia, Municipio, Estado, Pais, CodigoPostal);
    FILL(child(child(CP20, "Ubicaciones", 1, 0), "Ubicacion", 0, 1), "Domicilio:Calle");
}

void VirtualXML_CartaPorte20SetMercanciasW(doc *p, S PesoBrutoTotal, S UnidadPeso, S PesoNetoTotal, S NumTotalMercancias, S CargoPorTasacion)
{
    FIELDS(PesoBrutoTotal, UnidadPeso, PesoNetoTotal, NumTotalMercancias, CargoPorTasacion);
    FILL(child(CP20, "Mercancias", 2, 0), NULL);
}

void VirtualXML_CartaPorte20AddMercanciaW(doc *p, S BienesTransp, S ClaveSTCC, S Descripcion, S Cantidad, S ClaveUnidad, S Unidad, S Dimensiones, S MaterialPeligroso, S CveMaterialPeligroso, S Embalaje, S DescripEmbalaje, S PesoEnKg, S ValorMercancia, S Moneda, S FraccionArancelaria, S UUIDComercioExt, S UnidadPesoMerc, S PesoBruto, S PesoNeto, S PesoTara, S NumPiezas)
{
    FIELDS(BienesTransp, ClaveSTCC, Descripcion, Cantidad, ClaveUnidad, Unidad, Dimensiones, MaterialPeligroso, CveMaterialPeligroso, Embalaje, DescripEmbalaje, PesoEnKg, ValorMercancia, Moneda, FraccionArancelaria, UUIDComercioExt, UnidadPesoMerc, PesoBruto, PesoNeto, PesoTara, NumPiezas);
    FILL(child(child(CP20, "Mercancias", 2, 0), "Mercancia", 1, 1), "DetalleMercancia:UnidadPesoMerc");
}

/* Ahead of the DetalleMercancia (rank 1) of the last Mercancia. */
void VirtualXML_CartaPorte20AddMercanciaCantidadTransportaW(doc *p, S Cantidad, S IDOrigen, S IDDestino, S CvesTransporte)
{
    FIELDS(Cantidad, IDOrigen, IDDestino, CvesTransporte);
    FILL(child(child(child(CP20, "Mercancias", 2, 0), "Mercancia", 1, 0), "CantidadTransporta", 0, 1), NULL);
}

void VirtualXML_CartaPorte20SetMercanciasAutotransporteW(doc *p, S PermSCT, S NumPermisoSCT, S ConfigVehicular, S PlacaVM, S AnioModeloVM, S AseguraRespCivil, S PolizaRespCivil, S AseguraMedAmbiente, S PolizaMedAmbiente, S AseguraCarga, S PolizaCarga, S PrimaSeguro, S SubTipoRem1, S Placa1, S SubTipoRem2, S Placa2)
{
    FIELDS(PermSCT, NumPermisoSCT, ConfigVehicular, PlacaVM, AnioModeloVM, AseguraRespCivil, PolizaRespCivil, AseguraMedAmbiente, PolizaMedAmbiente, AseguraCarga, PolizaCarga, PrimaSeguro);
    node *el = FILL(child(child(CP20, "Mercancias", 2, 0), "Autotransporte", 2, 0), "IdentificacionVehicular:ConfigVehicular Seguros:AseguraRespCivil");
    remolque(el, 3, SubTipoRem1, Placa1);
    remolque(el, 3, SubTipoRem2, Placa2);
}

void VirtualXML_CartaPorte20AddFiguraTransporteTiposFiguraW(doc *p, S TipoFigura, S RFCFigura, S NumLicencia, S NombreFigura, S NumRegIdTribFigura, S ResidenciaFiscalFigura, S ParteTransporte, S Calle, S NumeroExterior, S NumeroInterior, S Colonia, S Localidad, S Referencia, S Municipio, S Estado, S Pais, S CodigoPostal)
{
    FIELDS(TipoFigura, RFCFigura, NumLicencia, NombreFigura, NumRegIdTribFigura, ResidenciaFiscalFigura, ParteTransporte, Calle, NumeroExterior, NumeroInterior, Colonia, Localidad, Referencia, Municipio, Estado, Pais, CodigoPostal);
    FILL(child(child(CP20, "FiguraTransporte", 3, 0), "TiposFigura", 0, 1), "PartesTransporte:ParteTransporte Domicilio:Calle");
}

/* Ahead of the Domicilio (rank 2) of the last TiposFigura. */
void VirtualXML_CartaPorte20AddFiguraTransporteTiposFiguraPartesTransporteW(doc *p, S ParteTransporte)
{
    FIELDS(ParteTransporte);
    FILL(child(child(child(CP20, "FiguraTransporte", 3, 0), "TiposFigura", 0, 0), "PartesTransporte", 1, 1), NULL);
}

/* ---- Seal, stamp and write ---- */

static char *base64(const unsigned char *data, int n)
{
    char *o = malloc(4 * ((n + 2) / 3) + 1);
    EVP_EncodeBlock((unsigned char *)o, data, n);
    return o;
}

static char *sign(EVP_PKEY *key, const char *text)
{
    size_t n = EVP_PKEY_get_size(key);
    unsigned char *sig = malloc(n);
    EVP_MD_CTX *ctx = EVP_MD_CTX_new();
    EVP_DigestSignInit(ctx, NULL, EVP_sha256(), NULL, key);
    EVP_DigestSign(ctx, sig, &n, (const unsigned char *)text, strlen(text));
    EVP_MD_CTX_free(ctx);
    char *b = base64(sig, n);
    free(sig);
    return b;
}

/* The certificate (DER X.509) and the private key (DER PKCS#8, encrypted with pwd), which must be
   the certificate's own. */
static int load(const char *cer, const char *key, const char *pwd, X509 **x, EVP_PKEY **k)
{
    BIO *b = BIO_new_file(cer, "rb");
    *x = b ? d2i_X509_bio(b, NULL) : NULL;
    BIO_free(b);
    b = BIO_new_file(key, "rb");
    *k = b ? d2i_PKCS8PrivateKey_bio(b, NULL, NULL, (void *)pwd) : NULL;
    BIO_free(b);
    return *x && *k && X509_check_private_key(*x, *k);
}

/* SAT's certificate numbers: the serial number's bytes are its ASCII digits. */
static char *cert_number(X509 *x)
{
    const ASN1_INTEGER *s = X509_get0_serialNumber(x);
    return strndup((const char *)ASN1_STRING_get0_data(s), ASN1_STRING_length(s));
}

static char *cert_base64(X509 *x)
{
    unsigned char *der = NULL;
    int n = i2d_X509(x, &der);
    char *b = base64(der, n);
    OPENSSL_free(der);
    return b;
}

static char *pac_path(char out[1024], const char *file)
{
    const char *dir = getenv("VIRTUALXML_PAC_DIR");
    snprintf(out, 1024, "%s/%s", dir ? dir : ".", file);
    return out;
}

static void cadena(FILE *f, node *n)
{
    for (attr *a = n->attrs; a; a = a->next)
        if (strcmp(a->name, "Sello") && strcmp(a->name, "Certificado") && strncmp(a->name, "xmlns", 5))
            fprintf(f, "|%s", a->value);
    for (node *k = n->kids; k; k = k->next) cadena(f, k);
}

static void write_xml(FILE *f, node *n)
{
    fprintf(f, "<%s", n->name);
    for (attr *a = n->attrs; a; a = a->next) {
        fprintf(f, " %s=\"", a->name);
        for (const char *c = a->value; *c; c++)
            switch (*c) {
            case '&': fputs("&amp;", f); break;
            case '<': fputs("&lt;", f); break;
            case '>': fputs("&gt;", f); break;
            case '"': fputs("&quot;", f); break;
            default: fputc(*c, f);
            }
        fputc('"', f);
    }
    if (!n->kids) { fputs("/>", f); return; }
    fputc('>', f);
    for (node *k = n->kids; k; k = k->next) write_xml(f, k);
    fprintf(f, "</%s>", n->name);
}

/* The UUIDs this CFDI relates to, for the ledger. */
static void related(FILE *f, node *n)
{
    const char *local = strchr(n->name, ':') + 1;
    if (!strcmp(local, "CfdiRelacionado")) fprintf(f, " %s", get(n, "UUID"));
    if (!strcmp(local, "DoctoRelacionado")) fprintf(f, " %s", get(n, "IdDocumento"));
    for (node *k = n->kids; k; k = k->next) related(f, k);
}

static int fail(doc *p, int code, const char *title, const char *reason)
{
    free(p->val[1]);
    free(p->val[2]);
    p->val[1] = utf16(title);
    p->val[2] = utf16(reason);
    return code;
}

/* The stamping service's part: the TimbreFiscalDigital, and the ledger's record. */
static int stamp(doc *p, const char *sello)
{
    char path[1024], key_path[1024], uuid[37], fecha[20];
    X509 *cert;
    EVP_PKEY *key;
    if (!load(pac_path(path, "pac.cer"), pac_path(key_path, "pac.key"), PAC_PASSWORD, &cert, &key)) {
        X509_free(cert);
        EVP_PKEY_free(key);
        return fail(p, 3, "Error de timbrado", "El servicio de timbrado no pudo leer su certificado o su llave, o no son pareja");
    }
    unsigned char r[16];
    RAND_bytes(r, 16);
    r[6] = (r[6] & 0x0F) | 0x40;
    r[8] = (r[8] & 0x3F) | 0x80;
    for (int i = 0, j = 0; i < 16; i++) j += sprintf(uuid + j, "%s%02X", i == 4 || i == 6 || i == 8 || i == 10 ? "-" : "", r[i]);
    now(fecha);
    char *number = cert_number(cert), *cadena_sat;
    asprintf(&cadena_sat, "||1.1|%s|%s|%s|%s|%s||", uuid, fecha, PAC_RFC, sello, number);
    node *tfd = complement(p, "tfd:TimbreFiscalDigital", "http://www.sat.gob.mx/TimbreFiscalDigital", "1.1");
    set(tfd, "UUID", strdup(uuid));
    set(tfd, "FechaTimbrado", strdup(fecha));
    set(tfd, "RfcProvCertif", strdup(PAC_RFC));
    set(tfd, "SelloCFD", strdup(sello));
    set(tfd, "NoCertificadoSAT", number);
    char *sello_sat = sign(key, cadena_sat);
    set(tfd, "SelloSAT", sello_sat);
    char *pac_cert = cert_base64(cert);
    p->val[6] = utf16(pac_cert);
    free(pac_cert);
    p->val[7] = utf16(sello_sat);
    p->val[8] = utf16(cadena_sat);
    free(cadena_sat);
    X509_free(cert);
    EVP_PKEY_free(key);
    FILE *f = fopen(pac_path(path, "timbres.txt"), "a");
    if (!f) return fail(p, 3, "Error de timbrado", "El servicio de timbrado no pudo registrar el CFDI");
    fprintf(f, "%s %s %s %s vigente", uuid, get(child(p->root, "Emisor", 2, 0), "Rfc"), get(child(p->root, "Receptor", 3, 0), "Rfc"), get(p->root, "Total"));
    related(f, p->root);
    fputc('\n', f);
    fclose(f);
    return 0;
}

int VirtualXML_ProcesaDocumentoW(doc *p, S csd, S key, S keypwd, S outfile)
{
    char *c = arg(csd), *k = arg(key), *pwd = arg(keypwd), *out = arg(outfile), *text, *sello, *xml;
    size_t len;
    X509 *cert;
    EVP_PKEY *pkey;
    int rc = 0;
    if (!load(c, k, pwd, &cert, &pkey)) {
        rc = fail(p, 1, "Error en el CSD", "No se pudo leer el certificado o la llave privada, la contraseña es incorrecta o la llave no es la del certificado");
        goto done;
    }
    set(p->root, "NoCertificado", cert_number(cert));
    set(p->root, "Certificado", cert_base64(cert));
    FILE *f = open_memstream(&text, &len);
    fputc('|', f);
    cadena(f, p->root);
    fputs("||", f);
    fclose(f);
    sello = sign(pkey, text);
    set(p->root, "Sello", sello);
    rc = stamp(p, sello);
    if (!rc) {
        f = open_memstream(&xml, &len);
        fputs("<?xml version=\"1.0\" encoding=\"UTF-8\"?>\n", f);
        write_xml(f, p->root);
        fputc('\n', f);
        fclose(f);
        FILE *o = fopen(out, "wb");
        int written = o && fwrite(xml, 1, len, o) == len;
        if (o && fclose(o)) written = 0;
        if (!written) {
            if (o) remove(out);
            rc = fail(p, 4, "Error al escribir", "No se pudo escribir el archivo de salida");
        } else {
            p->val[1] = utf16(xml);
            p->val[2] = utf16("");
            p->val[3] = utf16(get(p->root, "Certificado"));
            p->val[4] = utf16(sello);
            p->val[5] = utf16(text);
        }
        free(xml);
    }
    free(text);
done:
    X509_free(cert);
    EVP_PKEY_free(pkey);
    free(c); free(k); free(pwd); free(out);
    return rc;
}

const uint16_t *VirtualXML_GetValueW(doc *p, int value)
{
    static const uint16_t empty[1];
    return value >= 1 && value <= 8 && p->val[value] ? p->val[value] : empty;
}

/* ---- Cancel and status, answered by the stamping service from its ledger ---- */

/* A ledger line: UUID RfcEmisor RfcReceptor Total vigente|cancelado [related UUIDs...] */
typedef struct { char *line, *uuid, *emisor, *receptor, *total, *estado, *rel; } record;

static int read_ledger(record **out)
{
    char path[1024], *line = NULL;
    size_t cap = 0;
    int n = 0;
    FILE *f = fopen(pac_path(path, "timbres.txt"), "r");
    *out = NULL;
    while (f && getline(&line, &cap, f) > 0) {
        *out = realloc(*out, (n + 1) * sizeof **out);
        record *r = &(*out)[n++];
        char **field[] = {&r->uuid, &r->emisor, &r->receptor, &r->total, &r->estado, &r->rel}, *s = r->line = strdup(line);
        for (int i = 0; i < 6; i++) {
            s += strspn(s, " \t");
            *field[i] = s;
            s += strcspn(s, i < 5 ? " \t\r\n" : "\r\n");
            if (*s) *s++ = 0;
        }
    }
    free(line);
    if (f) fclose(f);
    return n;
}

static int write_ledger(record *r, int n)
{
    char path[1024];
    FILE *f = fopen(pac_path(path, "timbres.txt"), "w");
    for (int i = 0; f && i < n; i++)
        if (*r[i].uuid) fprintf(f, "%s %s %s %s %s%s%s\n", r[i].uuid, r[i].emisor, r[i].receptor, r[i].total, r[i].estado, *r[i].rel ? " " : "", r[i].rel);
    return f && !fclose(f);
}

static void free_ledger(record *r, int n)
{
    for (int i = 0; i < n; i++) free(r[i].line);
    free(r);
}

/* The ledger's answer for one CFDI: -2 not there, -3 other data, -1 cancelled, 1 related to by a
   vigente CFDI, 2 vigente and free. cancel makes a vigente, unrelated record cancelled. */
static int consult(S rfcEmisor, S rfcReceptor, S Total, const char *uuid, int cancel, const char **estado)
{
    char *e = arg(rfcEmisor), *r = arg(rfcReceptor), *t = arg(Total);
    record *l;
    int n = read_ledger(&l), code = -2, i = 0;
    while (i < n && strcmp(l[i].uuid, uuid)) i++;
    *estado = "no encontrado";
    if (i < n) {
        int rel = 0;
        for (int j = 0; j < n; j++)
            if (j != i && !strcmp(l[j].estado, "vigente") && strstr(l[j].rel, uuid)) rel = 1;
        if (strcmp(l[i].emisor, e) || strcmp(l[i].receptor, r) || strcmp(l[i].total, t)) code = -3;
        else if (cancel && rel) code = -1;
        else if (cancel) {
            l[i].estado = "cancelado";
            code = write_ledger(l, n) ? 0 : -3;
        }
        else code = !strcmp(l[i].estado, "cancelado") ? -1 : rel ? 1 : 2;
        *estado = !strcmp(l[i].estado, "cancelado") ? "Cancelado" : "Vigente";
    }
    free_ledger(l, n);
    free(e); free(r); free(t);
    return code;
}

static int report(const char *op, S usuario, const char *uuid, int code, const char *estado, const char *message, S outResult, S outLog)
{
    char *res = arg(outResult), *log = arg(outLog), *user = arg(usuario), t[20];
    FILE *f = fopen(res, "w");
    if (f) {
        fprintf(f, "[%s]\nCodigo=%d\nUUID=%s\nEstado=%s\nMensaje=%s\n", op, code, uuid, estado, message);
        fclose(f);
    }
    now(t);
    if ((f = fopen(log, "a"))) {
        fprintf(f, "%s %s usuario=%s uuid=%s codigo=%d\n", t, op, user, uuid, code);
        fclose(f);
    }
    free(res); free(log); free(user);
    return code;
}

int VirtualXML_CancelaCFDIW(S usuario, S rfcEmisor, S rfcReceptor, S Total, S uuid, S csdFilePath, S keyFilePath, S keypwd, S outResult, S outLog, S reserved)
{
    (void)reserved;
    char *c = arg(csdFilePath), *k = arg(keyFilePath), *pwd = arg(keypwd), *u = arg(uuid);
    const char *estado = "", *message[] = {"Error en el proceso: los datos no corresponden al CFDI", "CFDI no encontrado", "CFDI vigente no cancelable: lo relaciona un CFDI vigente", "CFDI cancelado"};
    X509 *cert;
    EVP_PKEY *key;
    int code = load(c, k, pwd, &cert, &key) ? consult(rfcEmisor, rfcReceptor, Total, u, 1, &estado) : -3;
    code = report("CancelaCFDI", usuario, u, code, estado, *estado ? message[code + 3] : "Error en el proceso: no se pudo leer el certificado o la llave privada, la contraseña es incorrecta o la llave no es la del certificado", outResult, outLog);
    X509_free(cert);
    EVP_PKEY_free(key);
    free(c); free(k); free(pwd); free(u);
    return code;
}

int VirtualXML_GetStatusCFDIW(S usuario, S rfcEmisor, S rfcReceptor, S Total, S uuid, S outResult, S outLog, S reserved)
{
    (void)reserved;
    char *u = arg(uuid);
    const char *estado, *message[] = {"Error en el proceso: los datos no corresponden al CFDI", "CFDI no encontrado", "CFDI cancelado", "", "CFDI vigente no cancelable", "CFDI vigente cancelable"};
    int code = consult(rfcEmisor, rfcReceptor, Total, u, 0, &estado);
    code = report("GetStatusCFDI", usuario, u, code, estado, message[code + 3], outResult, outLog);
    free(u);
    return code;
}
