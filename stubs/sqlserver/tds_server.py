# Stand-in for the SQL Server network endpoint: a TDS 7.x server (the parts that Mono's
# System.Data.SqlClient uses) on 127.0.0.1:1433.  Statements go to tsql.Session, which runs
# them on PostgreSQL.  Accounts: the file named by TDS_ACCOUNTS (default: accounts beside
# this script), one "user password" a line.  Environment: PGHOST/PGPORT/PGUSER for the cluster,
# TDS_PORT (1433), TDS_DEBUG=1 logs every request.
import os, sys, socket, socketserver, struct, datetime, traceback, uuid
from decimal import Decimal
sys.path.insert(0, os.path.dirname(os.path.abspath(__file__)))
sys.dont_write_bytecode = True
import psycopg2
import tsql

HERE = os.path.dirname(os.path.abspath(__file__))
DEBUG = os.environ.get('TDS_DEBUG') == '1'
COLL = bytes([0x09, 0x04, 0xD0, 0x00, 0x34])   # SQL_Latin1_General_CP1_CI_AS


def log(*a):
    if DEBUG:
        print(*a, file=sys.stderr, flush=True)


def accounts():
    acc = {}
    path = os.environ.get('TDS_ACCOUNTS', os.path.join(HERE, 'accounts'))
    if os.path.exists(path):
        for line in open(path, encoding='utf-8'):
            line = line.strip()
            if line and not line.startswith('#'):
                u, _, p = line.partition(' ')
                acc[u.lower()] = p.strip()
    return acc


def pgconnect():
    return psycopg2.connect(host=os.environ.get('PGHOST', '/tmp'), port=os.environ.get('PGPORT', '5432'),
                            dbname=os.environ.get('PGDATABASE', 'sqlserver'), user=os.environ.get('PGUSER', 'postgres'))


def bvar(s):
    s = s or ''
    return bytes([len(s)]) + s.encode('utf-16le')


def usvar(s):
    s = s or ''
    return struct.pack('<H', len(s)) + s.encode('utf-16le')


class Reader:
    def __init__(self, b):
        self.b, self.i = b, 0

    def take(self, n):
        v = self.b[self.i:self.i + n]
        self.i += n
        return v

    def u8(self):
        return self.take(1)[0]

    def u16(self):
        return struct.unpack('<H', self.take(2))[0]

    def u32(self):
        return struct.unpack('<I', self.take(4))[0]

    def bvar(self):
        return self.take(self.u8() * 2).decode('utf-16le')

    def more(self):
        return self.i < len(self.b)


class Handler(socketserver.BaseRequestHandler):
    def setup(self):
        self.ver = 0x71
        self.pkt = 4096
        self.sess = None

    # ------------------------------------------------------------ packets
    def recv(self, n):
        b = b''
        while len(b) < n:
            c = self.request.recv(n - len(b))
            if not c:
                raise EOFError
            b += c
        return b

    def read_msg(self):
        data = b''
        first = True
        while True:
            h = self.recv(8)
            typ, status, length = h[0], h[1], struct.unpack('>H', h[2:4])[0]
            if first and status & 0x18 and self.sess:
                self.sess.reset()       # sp_reset_connection of a pooled connection
            first = False
            data += self.recv(length - 8)
            if status & 1:
                return typ, data

    def send(self, payload, typ=0x04):
        size = self.pkt - 8
        chunks = [payload[i:i + size] for i in range(0, len(payload), size)] or [b'']
        out = b''
        for k, c in enumerate(chunks):
            last = k == len(chunks) - 1
            out += struct.pack('>BBHHBB', typ, 1 if last else 0, len(c) + 8, 0, (k + 1) % 256, 0) + c
        self.request.sendall(out)

    def handle(self):
        try:
            while True:
                typ, data = self.read_msg()
                log('<-', hex(typ), len(data))
                if typ == 0x12:
                    self.prelogin(data)
                elif typ == 0x10:
                    if not self.login(data):
                        return
                elif self.sess is None:
                    return
                elif typ == 0x01:
                    self.batch(data)
                elif typ == 0x03:
                    self.rpc(data)
                elif typ == 0x0E:
                    self.tm(data)
                elif typ == 0x06:
                    self.send(self.done(0x20, 0, 0))
        except (EOFError, ConnectionError):
            pass
        except Exception:
            traceback.print_exc()
        finally:
            if self.sess:
                try:
                    self.sess.conn.close()
                except Exception:
                    pass

    # ------------------------------------------------------------ tokens
    def done(self, status, cmd, count, tok=0xFD):
        return struct.pack('<BHH', tok, status, cmd) + (struct.pack('<Q', count) if self.ver >= 0x72 else struct.pack('<I', count & 0xFFFFFFFF))

    def msg(self, tok, number, text, cls, state=1, proc=''):
        body = struct.pack('<iBB', number, state, cls) + usvar(text) + bvar('TDSSTUB') + bvar(proc)
        body += struct.pack('<I', 1) if self.ver >= 0x72 else struct.pack('<H', 1)
        return struct.pack('<BH', tok, len(body)) + body

    def env(self, typ, new, old):
        if isinstance(new, str):
            body = bytes([typ]) + bvar(new) + bvar(old)
        else:
            body = bytes([typ, len(new)]) + new + bytes([len(old)]) + old
        return struct.pack('<BH', 0xE3, len(body)) + body

    # ------------------------------------------------------------ login
    def prelogin(self, data):
        opts = [(0, struct.pack('>IH', 0x0F000000 | 2000, 0)), (1, b'\x02'), (2, b'\x00'), (3, b''), (4, b'\x00')]
        head = b''
        body = b''
        off = len(opts) * 5 + 1
        for t, v in opts:
            head += struct.pack('>BHH', t, off + len(body), len(v))
            body += v
        self.send(head + b'\xff' + body)

    def login(self, data):
        r = Reader(data)
        verbytes = data[4:8]
        self.ver = verbytes[3] if verbytes[3] >= 0x70 else 0x70
        psize = struct.unpack('<I', data[8:12])[0]
        if 512 <= psize <= 32767:
            self.pkt = psize

        def field(k):
            off, ln = struct.unpack('<HH', data[36 + 4 * k:40 + 4 * k])
            return data[off:off + ln * 2]
        host = field(0).decode('utf-16le')
        user = field(1).decode('utf-16le')
        pw = bytes(((b ^ 0xA5) >> 4 | ((b ^ 0xA5) & 0x0F) << 4) & 0xFF for b in field(2)).decode('utf-16le')
        db = field(8).decode('utf-16le')
        log('login', hex(self.ver), user, db, host, self.pkt)
        acc = accounts()
        if acc.get(user.lower()) != pw or not user:
            self.send(self.msg(0xAA, 18456, "Login failed for user '%s'." % user, 14) + self.done(0x02, 0, 0))
            return False
        try:
            self.sess = tsql.Session(pgconnect, None, user, socket.gethostname())
            if db:
                self.sess.use(db, env=False)
            self.sess.initial_db = self.sess.db
        except tsql.SqlErr as e:
            self.send(self.msg(0xAA, 4060, 'Cannot open database "%s" requested by the login. The login failed.' % db, 11)
                      + self.msg(0xAA, 18456, "Login failed for user '%s'." % user, 14) + self.done(0x02, 0, 0))
            return False
        cur = self.sess.db
        out = self.env(1, cur, 'master') + self.msg(0xAB, 5701, "Changed database context to '%s'." % cur, 0, 2)
        if self.ver >= 0x71:
            out += self.env(7, COLL, b'')
        out += self.env(2, 'us_english', '') + self.msg(0xAB, 5703, 'Changed language setting to us_english.', 0)
        tdsv = {0x70: 0x07000000, 0x71: 0x71000001, 0x72: 0x72090002, 0x73: 0x730B0003}.get(self.ver, 0x74000004)
        body = bytes([1]) + struct.pack('>I', tdsv) + bvar('Microsoft SQL Server') + bytes([15, 0, 0x07, 0xD0])
        out += struct.pack('<BH', 0xAD, len(body)) + body
        out += self.env(4, str(self.pkt), str(self.pkt)) + self.done(0, 0, 0)
        self.send(out)
        return True

    # ------------------------------------------------------------ requests
    def skip_headers(self, r):
        if self.ver >= 0x72 and len(r.b) >= 4:
            total = struct.unpack('<I', r.b[0:4])[0]
            if 4 <= total <= len(r.b):
                r.i = total

    def batch(self, data):
        r = Reader(data)
        self.skip_headers(r)
        sql = r.b[r.i:].decode('utf-16le')
        log('batch:', sql)
        self.respond(self.sess.batch(sql), False)

    def tm(self, data):
        r = Reader(data)
        self.skip_headers(r)
        t = r.u16()
        s = self.sess
        out = b''
        tid = struct.pack('<Q', s.conn.get_backend_pid())
        try:
            if t == 5:
                if not s.trancount:
                    s.q('BEGIN')
                s.trancount += 1
                out = self.env(8, tid, b'')
            elif t in (7, 8):
                if s.trancount:
                    s.q('COMMIT' if t == 7 else 'ROLLBACK')
                s.trancount = 0
                out = self.env(9 if t == 7 else 10, b'', tid)
            out += self.done(0, 0, 0)
        except tsql.SqlErr as e:
            out = self.msg(0xAA, e.number, e.msg, e.cls) + self.done(2, 0, 0)
        self.send(out)

    def rpc(self, data):
        r = Reader(data)
        self.skip_headers(r)
        n = r.u16()
        if n == 0xFFFF:
            name = {10: 'sp_executesql', 1: 'sp_cursor', 13: 'sp_prepexec', 11: 'sp_prepare', 12: 'sp_execute'}.get(r.u16(), '?')
        else:
            name = r.take(n * 2).decode('utf-16le')
        r.u16()
        params = []
        while r.more():
            if r.b[r.i] in (0x80, 0xFF):
                break
            pname = r.bvar()
            status = r.u8()
            typ, val = self.read_value(r)
            params.append((pname, typ, val, status))
        log('rpc', name, params)
        s = self.sess
        if name.lower() == 'sp_executesql':
            sql = params[0][2] if params else ''
            decl = dict(tsql.parse_param_decl(params[1][2])) if len(params) > 1 and params[1][2] else {}
            vals = {}
            for pname, typ, val, st in params[2:]:
                key = pname.lower() if pname.startswith('@') else '@' + pname.lower()
                vals[key] = (decl.get(key, typ), val)
            events = s.batch(sql, vals)
        else:
            lits = ', '.join('%s = %s' % (p[0], self.tlit(p[2])) for p in params)
            events = s.batch('EXEC %s %s' % (name, lits))
        self.respond(events, True)

    def tlit(self, v):
        if isinstance(v, str):
            return "N'" + v.replace("'", "''") + "'"
        if isinstance(v, datetime.datetime):
            return "'" + v.isoformat(' ') + "'"
        if isinstance(v, (bytes, bytearray)):
            return '0x' + bytes(v).hex()
        return 'NULL' if v is None else str(v)

    def read_value(self, r):
        t = r.u8()
        fixed = {0x30: 1, 0x32: 1, 0x34: 2, 0x38: 4, 0x7F: 8, 0x3E: 8, 0x3B: 4, 0x3D: 8, 0x3A: 4, 0x3C: 8, 0x7A: 4, 0x1F: 0}
        if t in fixed:
            return self.decode(t, r.take(fixed[t]), fixed[t], 0, 0)
        if t in (0x26, 0x68, 0x6D, 0x6E, 0x6F, 0x24):
            mx = r.u8()
            ln = r.u8()
            return self.decode(t, r.take(ln) if ln else None, mx, 0, 0)
        if t in (0x6A, 0x6C):
            r.u8()
            p, sc = r.u8(), r.u8()
            ln = r.u8()
            return self.decode(t, r.take(ln) if ln else None, 0, p, sc)
        if t == 0x28:
            ln = r.u8()
            return self.decode(t, r.take(ln) if ln else None, 0, 0, 0)
        if t in (0x29, 0x2A, 0x2B):
            sc = r.u8()
            ln = r.u8()
            return self.decode(t, r.take(ln) if ln else None, 0, 0, sc)
        if t in (0xA7, 0xAF, 0xE7, 0xEF, 0xA5, 0xAD):
            mx = r.u16()
            if t in (0xA7, 0xAF, 0xE7, 0xEF) and self.ver >= 0x71:
                r.take(5)
            if mx == 0xFFFF:    # PLP
                total = struct.unpack('<Q', r.take(8))[0]
                if total == 0xFFFFFFFFFFFFFFFF:
                    return self.decode(t, None, 0, 0, 0)
                b = b''
                while True:
                    ln = r.u32()
                    if ln == 0:
                        break
                    b += r.take(ln)
                return self.decode(t, b, 0, 0, 0)
            ln = r.u16()
            return self.decode(t, None if ln == 0xFFFF else r.take(ln), mx, 0, 0)
        if t in (0x23, 0x63, 0x22):
            r.u32()
            if t != 0x22 and self.ver >= 0x71:
                r.take(5)
            ln = struct.unpack('<i', r.take(4))[0]
            return self.decode(t, None if ln < 0 else r.take(ln), 0, 0, 0)
        raise ValueError('unsupported parameter type 0x%02x' % t)

    def decode(self, t, b, mx, p, sc):
        """-> (pg type, python value)"""
        ints = {0x30: 'smallint', 0x34: 'smallint', 0x38: 'integer', 0x7F: 'bigint'}
        if t in ints or (t == 0x26):
            typ = ints.get(t) or {1: 'smallint', 2: 'smallint', 4: 'integer', 8: 'bigint'}[mx]
            return typ, None if b is None else int.from_bytes(b, 'little', signed=len(b) > 1)
        if t in (0x32, 0x68):
            return 'smallint', None if b is None else int(b[0] != 0)
        if t in (0x3E, 0x3B, 0x6D):
            if b is None:
                return 'double precision', None
            return 'double precision', struct.unpack('<d' if len(b) == 8 else '<f', b)[0]
        if t in (0x3C, 0x7A, 0x6E):
            if b is None:
                return 'numeric(19,4)', None
            v = struct.unpack('<i', b)[0] if len(b) == 4 else (struct.unpack('<i', b[:4])[0] << 32) + struct.unpack('<I', b[4:])[0]
            return 'numeric(19,4)', Decimal(v).scaleb(-4)
        if t in (0x6A, 0x6C):
            typ = 'numeric(%d,%d)' % (p, sc)
            if b is None:
                return typ, None
            v = Decimal(int.from_bytes(b[1:], 'little')).scaleb(-sc)
            return typ, v if b[0] == 1 else -v
        if t in (0x3D, 0x3A, 0x6F):
            if b is None:
                return 'timestamp(3)', None
            if len(b) == 4:
                d, m = struct.unpack('<HH', b)
                return 'timestamp(3)', datetime.datetime(1900, 1, 1) + datetime.timedelta(days=d, minutes=m)
            d, ticks = struct.unpack('<iI', b)
            return 'timestamp(3)', datetime.datetime(1900, 1, 1) + datetime.timedelta(days=d, milliseconds=round(ticks * 10 / 3))
        if t == 0x28:
            return 'date', None if b is None else datetime.date(1, 1, 1) + datetime.timedelta(days=int.from_bytes(b, 'little'))
        if t in (0x29, 0x2A, 0x2B):
            if b is None:
                return 'timestamp(3)', None
            tl = {0: 3, 1: 3, 2: 3, 3: 4, 4: 4, 5: 5, 6: 5, 7: 5}[sc]
            ticks = int.from_bytes(b[:tl], 'little')
            secs = ticks / (10 ** sc)
            if t == 0x29:
                return 'time', (datetime.datetime(2000, 1, 1) + datetime.timedelta(seconds=secs)).time()
            days = int.from_bytes(b[tl:tl + 3], 'little')
            return 'timestamp(3)', datetime.datetime(1, 1, 1) + datetime.timedelta(days=days, seconds=secs)
        if t == 0x24:
            return 'uuid', None if b is None else uuid.UUID(bytes_le=bytes(b))
        if t in (0xA5, 0xAD, 0x22):
            return 'bytea', None if b is None else bytes(b)
        if t in (0xE7, 0xEF, 0x63):
            return 'varchar', None if b is None else bytes(b).decode('utf-16le')
        if t in (0xA7, 0xAF, 0x23):
            return 'varchar', None if b is None else bytes(b).decode('cp1252')
        return 'text', None

    # ------------------------------------------------------------ results
    def respond(self, events, rpc):
        out = []
        err = False
        for ev in events:
            k = ev[0]
            if k == 'rows':
                out.append(self.resultset(ev[1], ev[2]))
            elif k == 'done':
                _, count, cmd, inproc = ev
                st = 0x10 if count is not None else 0
                out.append(('DONE', st, cmd, count or 0, 0xFF if (inproc or rpc) else 0xFD))
            elif k == 'info':
                out.append(self.msg(0xAB, ev[1], ev[2], ev[3]))
            elif k == 'error':
                err = True
                out.append(self.msg(0xAA, ev[1], ev[2], ev[3], ev[4]))
            elif k == 'envdb':
                out.append(self.env(1, ev[1], ev[2]))
            elif k == 'envtx':
                tid = struct.pack('<Q', self.sess.conn.get_backend_pid())
                out.append(self.env({'begin': 8, 'commit': 9, 'rollback': 10}[ev[1]],
                                    tid if ev[1] == 'begin' else b'', b'' if ev[1] == 'begin' else tid))
        payload = b''
        for x in out:
            if isinstance(x, tuple):
                _, st, cmd, count, tok = x
                payload += self.done(st | 0x01, cmd, count, tok)
            else:
                payload += x
        if rpc:
            payload += struct.pack('<Bi', 0x79, 0) + self.done(0x02 if err else 0, 0, 0, 0xFE)
        else:
            payload += self.done(0x02 if err else 0, 0, 0)
        self.send(payload)

    def resultset(self, cols, rows):
        meta = struct.pack('<BH', 0x81, len(cols))
        kinds = []
        for idx, (name, oid, prec, scale, isize) in enumerate(cols):
            vals = [r[idx] for r in rows]
            ut = struct.pack('<I', 0) if self.ver >= 0x72 else struct.pack('<H', 0)
            flags = struct.pack('<H', 0x09)
            if oid == 16:
                ti, kind = b'\x68\x01', ('bit',)
            elif oid in (21, 23, 20, 26):
                size = {21: 2, 23: 4}.get(oid, 8)
                ti, kind = bytes([0x26, size]), ('int', size)
            elif oid in (700, 701):
                ti, kind = b'\x6d\x08', ('flt',)
            elif oid == 1700:
                sc = scale if isinstance(scale, int) and 0 <= scale <= 38 and scale != 65535 else None
                if sc is None:
                    sc = 0
                    for v in vals:
                        if isinstance(v, Decimal) and v.is_finite():
                            sc = max(sc, -v.as_tuple().exponent)
                    sc = min(sc, 18)
                ti, kind = bytes([0x6A, 17, 38, sc]), ('dec', sc)
            elif oid in (1082, 1114, 1184):
                ti, kind = b'\x6f\x08', ('dt',)
            elif oid == 17:
                big = any(v is not None and len(v) > 8000 for v in vals)
                ti = (b'\x22' + struct.pack('<i', 0x7FFFFFFF) + self.tablename()) if big else (b'\xa5' + struct.pack('<H', 8000))
                kind = ('image',) if big else ('vbin',)
            else:
                svals = [None if v is None else self.text(v) for v in vals]
                big = any(sv is not None and len(sv) > 4000 for sv in svals)
                coll = COLL if self.ver >= 0x71 else b''
                ti = (b'\x63' + struct.pack('<i', 0x7FFFFFFE) + coll + self.tablename()) if big else (b'\xe7' + struct.pack('<H', 8000) + coll)
                kind = ('ntext',) if big else ('nvar',)
            meta += ut + flags + ti + bvar(name[:128])
            kinds.append(kind)
        body = [meta]
        for r in rows:
            row = [b'\xd1']
            for kind, v in zip(kinds, r):
                row.append(self.value(kind, v))
            body.append(b''.join(row))
        return b''.join(body)

    def tablename(self):
        return b'\x00' if self.ver >= 0x72 else struct.pack('<H', 0)

    def text(self, v):
        if isinstance(v, str):
            return v
        if isinstance(v, Decimal):
            return format(v, 'f')
        if isinstance(v, (bytes, memoryview)):
            return '0x' + bytes(v).hex().upper()
        if isinstance(v, datetime.datetime):
            return v.isoformat(' ')
        return str(v)

    def value(self, kind, v):
        k = kind[0]
        if k == 'nvar':
            if v is None:
                return b'\xff\xff'
            b = self.text(v).encode('utf-16le')
            return struct.pack('<H', len(b)) + b
        if k == 'ntext' or k == 'image':
            if v is None:
                return b'\x00'
            b = self.text(v).encode('utf-16le') if k == 'ntext' else bytes(v)
            return b'\x10' + b'\x00' * 16 + b'\x00' * 8 + struct.pack('<i', len(b)) + b
        if v is None:
            return b'\xff\xff' if k == 'vbin' else b'\x00'
        if k == 'int':
            return bytes([kind[1]]) + int(v).to_bytes(kind[1], 'little', signed=True)
        if k == 'bit':
            return b'\x01' + (b'\x01' if v else b'\x00')
        if k == 'flt':
            return b'\x08' + struct.pack('<d', float(v))
        if k == 'dec':
            sc = kind[1]
            d = Decimal(v)
            n = int(d.scaleb(sc).to_integral_value())
            return bytes([17, 1 if n >= 0 else 0]) + abs(n).to_bytes(16, 'little')
        if k == 'dt':
            if not isinstance(v, datetime.datetime):
                if isinstance(v, datetime.date):
                    v = datetime.datetime(v.year, v.month, v.day)
                else:
                    return b'\x00'
            delta = v - datetime.datetime(1900, 1, 1)
            ms = delta.seconds * 1000 + delta.microseconds // 1000
            return b'\x08' + struct.pack('<iI', delta.days, round(ms * 3 / 10))
        if k == 'vbin':
            b = bytes(v)
            return struct.pack('<H', len(b)) + b
        return b'\x00'


class Server(socketserver.ThreadingMixIn, socketserver.TCPServer):
    allow_reuse_address = True
    daemon_threads = True


if __name__ == '__main__':
    port = int(os.environ.get('TDS_PORT', '1433'))
    host = os.environ.get('TDS_HOST', '127.0.0.1')
    srv = Server((host, port), Handler)
    print('TDS stand-in listening on %s:%d' % (host, port), flush=True)
    srv.serve_forever()
