# Stand-in for the e-CF provider's API (The Factory HKA, "MELNEREX" in the code): the five URLs of the
# settings ApiMELNEREX_Autenticacion, _Enviar, _Estatus, _ConsultaRNC, _Anular (and their Demo_ twins).
# Signs in the accounts of the data file, checks and remembers the documents sent, answers their status,
# voids them and looks taxpayers up in the data file's register. Documents live in memory only.
#   /usr/bin/python3 stubs/efactura/efactura.py [DATA.json] [--port 8081]
# DATA.json (default datos.json beside this file): {"cuentas": [{"rnc","usuario","clave"}],
#   "contribuyentes": [{"rnc","razonSocial","nombreComercial","fechaIncorporacion","estado"}]}
# Test/admin: POST /admin/Estado {"rnc","documento","codigo"} sets a remembered document's state.
import base64, hashlib, json, os, re, secrets, sys, threading
from datetime import datetime, timedelta
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer

args = sys.argv[1:]
port = 8081
if '--port' in args:
    i = args.index('--port'); port = int(args[i + 1]); del args[i:i + 2]
DATOS = json.load(open(args[0] if args else os.path.join(os.path.dirname(os.path.abspath(__file__)), 'datos.json'), encoding='utf-8'))
# Codes as the callers read them: Enviar 0 = received (with security code), 108 = e-NCF already sent
# ("EN ESPERA", the status sync fetches it), 118 = e-NCF voided; states 1-4 as below, 113 voided (both
# stored as 80 by ModificarFacturaProcesada); Anulacion 80.
ESTADOS = {1: 'Aceptado', 2: 'Rechazado', 3: 'En Proceso', 4: 'Aceptado Condicional', 113: 'Secuencia anulada'}
TOKENS, DOCS, LOCK = {}, {}, threading.Lock()   # token -> (rnc, expiry); (rnc, e-NCF) -> document


class Error(Exception):
    def __init__(self, http, body):
        self.http, self.body = http, body


def falla(codigo, mensaje, http=400):
    return Error(http, {'procesado': False, 'codigo': codigo, 'mensaje': mensaje})


def sesion(token, rnc=None):
    t = TOKENS.get(token or '')
    if not t or t[1] < datetime.now():
        raise falla(401, 'Token no válido o vencido', 401)
    if rnc is not None and rnc != t[0]:
        raise falla(403, 'El RNC %s no corresponde al token' % rnc, 403)
    return t[0]


def autenticacion(q):
    ok = any(c['rnc'] == q.get('rnc') and c['usuario'] == q.get('usuario') and c['clave'] == q.get('clave') for c in DATOS['cuentas'])
    if not ok:
        return {'codigo': 103, 'mensaje': 'RNC, usuario o clave incorrectos', 'token': '', 'fechaExpiracion': ''}
    token, fin = secrets.token_hex(24), datetime.now() + timedelta(hours=8)
    TOKENS[token] = (q['rnc'], fin)
    return {'codigo': 0, 'mensaje': 'Autenticación exitosa', 'token': token, 'fechaExpiracion': fin.strftime('%Y-%m-%dT%H:%M:%S')}


def campo(d, ruta):
    for p in ruta.split('.'):
        d = d.get(p) if isinstance(d, dict) else None
    return d


def enviar(q):
    rnc = sesion(q.get('Token'))
    doc = q.get('documentoElectronico') or {}
    enc = doc.get('encabezado') or {}
    ncf, tipo = str(campo(enc, 'identificacionDocumento.ncf') or ''), str(campo(enc, 'identificacionDocumento.tipoDocumento') or '')
    err = {}
    falta = lambda r: err.setdefault(r, []).append('El campo %s es requerido' % r)
    if not re.fullmatch(r'E(3[1-4]|4[1-7])\d{10}', ncf):
        err.setdefault('identificacionDocumento.ncf', []).append('e-NCF no válido: "%s"' % ncf)
    elif tipo != ncf[1:3]:
        err.setdefault('identificacionDocumento.tipoDocumento', []).append('El tipo %s no corresponde al e-NCF %s' % (tipo, ncf))
    if tipo not in ('32', '34', '') and not campo(enc, 'identificacionDocumento.fechaVencimientoSecuencia'):
        falta('identificacionDocumento.fechaVencimientoSecuencia')
    for r in ('emisor.razonSocial', 'emisor.direccion', 'emisor.fechaEmision'):
        if not campo(enc, r): falta(r)
    if campo(enc, 'emisor.rnc') != rnc:
        err.setdefault('emisor.rnc', []).append('El RNC emisor debe ser %s' % rnc)
    if tipo in ('31', '41', '44', '45'):
        for r in ('comprador.rnc', 'comprador.razonSocial'):
            if not campo(enc, r): falta(r)
    try:
        total = float(campo(enc, 'totales.montoTotal'))
    except (TypeError, ValueError):
        total = None; falta('totales.montoTotal')
    items = doc.get('detallesItems') or []
    if not items: falta('detallesItems')
    for n, it in enumerate(items):
        for r in ('nombre', 'cantidad', 'precioUnitario'):
            if not it.get(r): falta('detallesItems[%d].%s' % (n, r))
    if err:
        raise Error(400, {'status': 400, 'title': 'Uno o más campos no son válidos', 'errors': err})
    with LOCK:
        previo = DOCS.get((rnc, ncf))
        if previo:
            if previo['estado'] == 113:
                return {'procesado': False, 'codigo': 118, 'mensaje': 'El e-NCF %s fue anulado' % ncf}
            return {'procesado': False, 'codigo': 108, 'mensaje': 'El e-NCF %s ya fue enviado' % ncf}
        firma = datetime.now().strftime('%d-%m-%Y %H:%M:%S')
        cseg = base64.b32encode(hashlib.sha256(('%s|%s|%s|%s' % (rnc, ncf, total, firma)).encode()).digest()).decode()[:6]
        xml = '<ECF><eNCF>%s</eNCF><RNCEmisor>%s</RNCEmisor><MontoTotal>%s</MontoTotal><CodigoSeguridad>%s</CodigoSeguridad><FechaHoraFirma>%s</FechaHoraFirma></ECF>' % (ncf, rnc, total, cseg, firma)
        d = {'codigoSeguridad': cseg, 'fechaFirma': firma, 'fechaEmision': campo(enc, 'emisor.fechaEmision'),
             'xmlBase64': base64.b64encode(xml.encode()).decode(), 'estado': 1, 'tipo': tipo}
        DOCS[(rnc, ncf)] = d
    return {'procesado': True, 'codigo': 0, 'mensaje': 'Documento recibido', 'xmlBase64': d['xmlBase64'],
            'codigoSeguridad': cseg, 'fechaFirma': firma, 'fechaEmision': d['fechaEmision']}


def documento(rnc, ncf):
    d = DOCS.get((rnc, ncf))
    if not d:
        raise falla(404, 'El documento %s no existe para el RNC %s' % (ncf, rnc), 404)
    return d


def estatus(q):
    d = documento(sesion(q.get('token'), q.get('rnc')), q.get('documento'))
    return {'procesado': True, 'codigo': d['estado'], 'mensaje': ESTADOS.get(d['estado'], 'Estado %s' % d['estado']), 'codigoSeguridad': d['codigoSeguridad'],
            'fechaFirma': d['fechaFirma'], 'fechaEmision': d['fechaEmision'], 'observaciones': []}



def consulta_rnc(q):
    sesion(q.get('token'), q.get('rnc'))
    buscado = str(q.get('rncConsultar') or '')
    if not re.fullmatch(r'\d{9}|\d{11}', buscado):
        raise Error(400, {'status': 400, 'errors': {'RNCConsultar': ['El RNC o cédula debe tener 9 u 11 dígitos']}})
    for c in DATOS.get('contribuyentes', []):
        if c['rnc'] == buscado:
            return dict(c, codigo=0, mensaje='Consulta exitosa')
    return {'codigo': 1, 'mensaje': 'RNC %s no encontrado' % buscado, 'rnc': buscado, 'razonSocial': '',
            'nombreComercial': '', 'fechaIncorporacion': '', 'estado': ''}


def anulacion(q):
    rnc = sesion(q.get('Token'))
    an = q.get('Anulacion') or {}
    if campo(an, 'Encabezado.RNC') != rnc:
        raise falla(403, 'El RNC de la anulación no corresponde al token', 403)
    with LOCK:
        anular = []
        for det in an.get('DetallesAnulacion') or []:
            for r in det.get('TablaSecuenciasAnuladas') or []:
                desde, hasta = str(r.get('NCFDesde')), str(r.get('NCFHasta'))
                if not (re.fullmatch(r'E\d{12}', desde) and re.fullmatch(r'E\d{12}', hasta)) or desde[:3] != hasta[:3] or desde > hasta or hasta[1:3] != str(det.get('TipoDocumento')):
                    raise falla(400, 'Rango de e-NCF no válido: %s - %s' % (desde, hasta))
                for n in range(int(desde[3:]), int(hasta[3:]) + 1):
                    anular.append(documento(rnc, '%s%010d' % (desde[:3], n)))
        if not anular:
            raise falla(400, 'No se indicaron secuencias a anular')
        for d in anular:
            d['estado'] = 113
    return {'procesado': True, 'codigo': 80, 'mensaje': 'Secuencias anuladas: %d' % len(anular)}


def estado_admin(q):
    documento(q.get('rnc'), q.get('documento'))['estado'] = int(q.get('codigo'))
    return {'codigo': 0, 'mensaje': 'Estado cambiado'}


RUTAS = {'autenticacion': autenticacion, 'enviar': enviar, 'estatusdocumento': estatus, 'consultarnc': consulta_rnc,
         'anulacion': anulacion, 'estado': estado_admin}


class Api(BaseHTTPRequestHandler):
    protocol_version = 'HTTP/1.1'

    def do_POST(self):
        try:
            f = RUTAS.get(self.path.rstrip('/').rsplit('/', 1)[-1].lower())
            if not f:
                raise falla(404, 'Ruta no encontrada: %s' % self.path, 404)
            try:
                q = json.loads(self.rfile.read(int(self.headers.get('Content-Length') or 0)) or b'{}')
            except ValueError:
                raise falla(400, 'El cuerpo no es JSON válido')
            http, body = 200, f(q if isinstance(q, dict) else {})
        except Error as e:
            http, body = e.http, e.body
        data = json.dumps(body, ensure_ascii=False).encode('utf-8')
        self.send_response(http)
        self.send_header('Content-Type', 'application/json; charset=utf-8')
        self.send_header('Content-Length', str(len(data)))
        self.end_headers()
        self.wfile.write(data)


if __name__ == '__main__':
    ThreadingHTTPServer(('127.0.0.1', port), Api).serve_forever()
