# Stand-in for the SQL Server engine: runs the T-SQL this project sends on PostgreSQL.
# A pragmatic translator (token rewriting to PostgreSQL) plus a small interpreter for the
# procedural parts (IF/ELSE/BEGIN/END/DECLARE/SET/EXEC/WHILE/cursors/TRY).  Each T-SQL
# database is a PostgreSQL schema of one PostgreSQL database; catalog views live in "sys".
import re, datetime, decimal, uuid, threading
from decimal import Decimal
import psycopg2, psycopg2.extensions

psycopg2.extensions.register_type(psycopg2.extensions.new_type(
    (1082, 1114, 1184), 'TS', lambda v, c: None if v is None else _parse_ts(v)))


def _parse_ts(v):
    v = v.split('+')[0]
    for f in ('%Y-%m-%d %H:%M:%S.%f', '%Y-%m-%d %H:%M:%S', '%Y-%m-%d'):
        try:
            return datetime.datetime.strptime(v, f)
        except ValueError:
            pass
    return v


class SqlErr(Exception):
    def __init__(self, number, msg, cls=16, state=1):
        Exception.__init__(self, msg)
        self.number, self.msg, self.cls, self.state = number, msg, cls, state


class Return(Exception):
    pass


class Break(Exception):
    pass


class Continue(Exception):
    pass


# ---------------------------------------------------------------- tokens
TOKRE = re.compile(r"""(?P<ws>\s+)|(?P<c1>--[^\n]*)|(?P<c2>/\*.*?\*/)
|(?P<str>[Nn]?'(?:[^']|'')*')|(?P<br>\[(?:[^\]]|\]\])*\])|(?P<dq>"(?:[^"]|"")*")
|(?P<hex>0[xX][0-9a-fA-F]*)|(?P<num>(?:\d+\.?\d*|\.\d+)(?:[eE][+-]?\d+)?)
|(?P<var>@@?[\w#$@]*)|(?P<id>[^\W\d][\w#$@]*|\#[\w#$@]+)
|(?P<op><>|!=|<=|>=|!<|!>|\+=|-=|\*=|/=|::|\|\||[-+*/%=<>(),.;~&|^!:{}])""", re.S | re.X)


class T:
    __slots__ = ('k', 'v', 'u', 'p', 'e')

    def __init__(self, k, v, p, e):
        self.k, self.v, self.p, self.e = k, v, p, e
        self.u = v.upper() if k == 'id' else None

    def __repr__(self):
        return '%s:%s' % (self.k, self.v)


def tokenize(s):
    out, i, n = [], 0, len(s)
    while i < n:
        m = TOKRE.match(s, i)
        if not m:
            raise SqlErr(102, "Incorrect syntax near '%s'." % s[i:i + 10], 15)
        k = m.lastgroup
        t = m.group()
        if k == 'str':
            out.append(T('str', t[t.index("'") + 1:-1].replace("''", "'"), i, m.end()))
        elif k == 'br':
            out.append(T('qid', t[1:-1].replace(']]', ']'), i, m.end()))
        elif k == 'dq':
            out.append(T('qid', t[1:-1].replace('""', '"'), i, m.end()))
        elif k not in ('ws', 'c1', 'c2'):
            out.append(T(k, t, i, m.end()))
        i = m.end()
    return out


def isk(t, *words):
    return isinstance(t, T) and t.k == 'id' and t.u in words


def isop(t, *ops):
    return isinstance(t, T) and t.k == 'op' and t.v in ops


# ---------------------------------------------------------------- statement parser
STMT = {'SELECT', 'INSERT', 'UPDATE', 'DELETE', 'MERGE', 'IF', 'ELSE', 'WHILE', 'BEGIN', 'END',
        'DECLARE', 'SET', 'EXEC', 'EXECUTE', 'PRINT', 'USE', 'CREATE', 'ALTER', 'DROP', 'TRUNCATE',
        'RETURN', 'OPEN', 'FETCH', 'CLOSE', 'DEALLOCATE', 'BREAK', 'CONTINUE', 'RAISERROR', 'THROW',
        'COMMIT', 'ROLLBACK', 'GO', 'WITH', 'GRANT', 'SAVE', 'WAITFOR'}


class Parser:
    def __init__(self, toks, src):
        self.t, self.src, self.i = toks, src, 0

    def peek(self, o=0):
        j = self.i + o
        return self.t[j] if j < len(self.t) else None

    def block(self, until_end=False):
        out = []
        while self.i < len(self.t):
            t = self.peek()
            if isop(t, ';'):
                self.i += 1
                continue
            if until_end and isk(t, 'END') and not isk(self.peek(1), 'CONVERSATION'):
                return out
            out.append(self.stmt())
        if until_end:
            raise SqlErr(102, "Incorrect syntax near the end of the batch (missing END).", 15)
        return out

    def semi(self):
        if isop(self.peek(), ';'):
            self.i += 1

    def scan(self, start, first):
        """end index (exclusive) of a simple statement starting at start"""
        t, n = self.t, len(self.t)
        depth = case = 0
        seen_src = main = upd_set = False
        j = start + 1
        while j < n:
            x = t[j]
            if isop(x, '('):
                depth += 1
            elif isop(x, ')'):
                depth -= 1
                if depth < 0:
                    return j
            elif depth == 0:
                if isop(x, ';'):
                    return j
                if x.k == 'id':
                    u = x.u
                    if u == 'CASE':
                        case += 1
                    elif u == 'END':
                        if case:
                            case -= 1
                        elif first != 'MERGE':
                            return j
                    elif u in STMT and not case:
                        prev = t[j - 1]
                        nxt = t[j + 1] if j + 1 < n else None
                        if first == 'MERGE' and u != 'GO':
                            pass
                        elif u == 'SELECT' and (isk(prev, 'UNION', 'ALL', 'EXCEPT', 'INTERSECT', 'FOR', 'AS')
                                                or (first == 'INSERT' and not seen_src)):
                            seen_src = True
                        elif first == 'WITH' and not main and u in ('SELECT', 'INSERT', 'UPDATE', 'DELETE', 'MERGE'):
                            main = True
                            if u == 'MERGE':
                                first = 'MERGE'
                        elif u == 'WITH' and not (nxt is not None and nxt.k in ('id', 'qid') and j + 2 < n
                                                  and (isk(t[j + 2], 'AS') or isop(t[j + 2], '('))):
                            pass
                        elif u == 'SET' and first == 'UPDATE' and not upd_set:
                            upd_set = True      # a later SET starts the next statement
                        elif u == 'SET' and first == 'ALTER' or (first == 'WITH' and u == 'SET'):
                            pass
                        elif (u in ('DROP', 'SET') and first == 'ALTER') or (u == 'ALTER' and isk(nxt, 'COLUMN')):
                            pass
                        elif u == 'IF' and isk(nxt, 'EXISTS') and isk(prev, 'TABLE', 'VIEW', 'PROC', 'PROCEDURE', 'INDEX', 'TRIGGER', 'FUNCTION'):
                            pass
                        elif u == 'FETCH' and isk(prev, 'ROWS', 'ROW'):
                            pass
                        elif u == 'OPEN' and first == 'WITH':
                            pass
                        else:
                            return j
                    elif u in ('VALUES',) and first == 'INSERT':
                        seen_src = True
            j += 1
        return n

    def simple(self, kind):
        s = self.i
        e = self.scan(s, self.t[s].u if self.t[s].k == 'id' else '')
        self.i = e
        self.semi()
        return (kind, self.t[s:e])

    def cond(self):
        s = self.i
        depth = case = 0
        while self.i < len(self.t):
            x = self.t[self.i]
            if isop(x, '('):
                depth += 1
            elif isop(x, ')'):
                depth -= 1
            elif depth == 0 and x.k == 'id':
                if x.u == 'CASE':
                    case += 1
                elif x.u == 'END' and case:
                    case -= 1
                elif x.u in STMT and not case:
                    break
            self.i += 1
        return self.t[s:self.i]

    def stmt(self):
        t = self.peek()
        if t.k != 'id':
            if t.k == 'op' and t.v == '(':   # (SELECT ...) UNION ...
                return self.simple('sql')
            raise SqlErr(102, "Incorrect syntax near '%s'." % t.v, 15)
        u = t.u
        if u == 'IF':
            self.i += 1
            c = self.cond()
            then = self.stmt()
            self.semi()
            els = None
            if isk(self.peek(), 'ELSE'):
                self.i += 1
                els = self.stmt()
            return ('if', c, then, els)
        if u == 'WHILE':
            self.i += 1
            c = self.cond()
            return ('while', c, self.stmt())
        if u == 'BEGIN':
            n1 = self.peek(1)
            if isk(n1, 'TRY'):
                self.i += 2
                body = self.block(True)
                self.i += 1
                if isk(self.peek(), 'TRY'):
                    self.i += 1
                self.semi()
                catch = []
                if isk(self.peek(), 'BEGIN') and isk(self.peek(1), 'CATCH'):
                    self.i += 2
                    catch = self.block(True)
                    self.i += 1
                    if isk(self.peek(), 'CATCH'):
                        self.i += 1
                    self.semi()
                return ('try', body, catch)
            if isk(n1, 'TRAN', 'TRANSACTION', 'DISTRIBUTED'):
                self.simple('x')
                return ('begintran',)
            self.i += 1
            body = self.block(True)
            self.i += 1
            self.semi()
            return ('block', body)
        if u in ('COMMIT', 'ROLLBACK'):
            self.simple('x')
            return (u.lower(),)
        if u == 'DECLARE':
            s, tk = self.simple('x')
            return self.declare(tk)
        if u == 'SET':
            n1 = self.peek(1)
            s, tk = self.simple('x')
            if n1 is not None and n1.k == 'var':
                if len(tk) < 3 or not (isop(tk[2], '=', '+=', '-=', '*=', '/=')):
                    raise SqlErr(102, "Incorrect syntax near '%s'." % n1.v, 15)
                return ('set', n1.v, tk[2].v, tk[3:])
            return ('setopt', tk)
        if u == 'SELECT':
            n1 = self.peek(1)
            j = 1
            if isk(n1, 'TOP'):
                j = 3 if not isop(self.peek(2), '(') else 5
            v, eq = self.peek(j), self.peek(j + 1)
            s, tk = self.simple('sql')
            if v is not None and v.k == 'var' and isop(eq, '=', '+='):
                return ('selassign', tk)
            return ('sql', tk)
        if u in ('EXEC', 'EXECUTE'):
            s, tk = self.simple('x')
            return ('exec', tk)
        if u == 'PRINT':
            s, tk = self.simple('x')
            return ('print', tk[1:])
        if u == 'USE':
            s, tk = self.simple('x')
            return ('use', tk[1].v)
        if u == 'RETURN':
            s, tk = self.simple('x')
            return ('return', tk[1:])
        if u in ('BREAK', 'CONTINUE', 'GO'):
            self.i += 1
            self.semi()
            return (u.lower(),)
        if u in ('OPEN', 'CLOSE', 'DEALLOCATE', 'FETCH'):
            s, tk = self.simple('x')
            return ('cursor', tk)
        if u in ('RAISERROR', 'THROW'):
            s, tk = self.simple('x')
            return ('raise', tk)
        if u == 'END' and isk(self.peek(1), 'CONVERSATION'):
            self.simple('x')
            return ('noop',)
        if u in ('CREATE', 'ALTER'):
            j = 1
            if isk(self.peek(1), 'OR'):
                j = 3
            w = self.peek(j)
            if isk(w, 'PROC', 'PROCEDURE', 'TRIGGER', 'VIEW', 'FUNCTION'):
                s = self.i
                self.i = len(self.t)
                return ('create_' + ('proc' if w.u.startswith('PROC') else w.u.lower()), self.t[s:], u)
        if u in ('SELECT', 'INSERT', 'UPDATE', 'DELETE', 'MERGE', 'WITH', 'CREATE', 'ALTER', 'DROP', 'TRUNCATE', 'GRANT'):
            return self.simple('sql')
        if u in ('END', 'ELSE'):
            raise SqlErr(156, "Incorrect syntax near the keyword '%s'." % u, 15)
        # a bare procedure name: EXEC is optional on the first statement of a batch
        s, tk = self.simple('x')
        return ('exec', [T('id', 'EXEC', 0, 0)] + tk)

    def declare(self, tk):
        # DECLARE name CURSOR ... FOR select
        if len(tk) > 2 and tk[1].k == 'id' and isk(tk[2], 'CURSOR', 'INSENSITIVE', 'SCROLL'):
            j = next(i for i, x in enumerate(tk) if isk(x, 'FOR'))
            return ('cursordecl', tk[1].v.lower(), tk[j + 1:])
        items, cur = [], []
        depth = 0
        for x in tk[1:]:
            if isop(x, '('):
                depth += 1
            elif isop(x, ')'):
                depth -= 1
            if depth == 0 and isop(x, ','):
                items.append(cur)
                cur = []
            else:
                cur.append(x)
        items.append(cur)
        decls = []
        for it in items:
            name = it[0].v
            j = 1
            if isk(it[j], 'AS'):
                j += 1
            k = j + 1
            if k < len(it) and isop(it[k], '('):
                while not isop(it[k], ')'):
                    k += 1
                k += 1
            if isk(it[j], 'TABLE'):
                raise SqlErr(50000, 'table variables are not supported by this stand-in')
            typ = it[j:k]
            init = it[k + 1:] if k < len(it) and isop(it[k], '=') else None
            decls.append((name, typ, init))
        return ('declare', decls)


def split_top(items, sep=','):
    out, cur = [], []
    for x in items:
        if isinstance(x, T) and x.k == 'op' and x.v == sep:
            out.append(cur)
            cur = []
        else:
            cur.append(x)
    out.append(cur)
    return out


def group(toks):
    """nest tokens on parentheses: returns list of T and lists"""
    stack = [[]]
    for t in toks:
        if t.k == 'op' and t.v == '(':
            stack.append([])
        elif t.k == 'op' and t.v == ')':
            if len(stack) == 1:
                raise SqlErr(102, "Incorrect syntax near ')'.", 15)
            g = stack.pop()
            stack[-1].append(g)
        else:
            stack[-1].append(t)
    if len(stack) != 1:
        raise SqlErr(102, "Incorrect syntax near '('.", 15)
    return stack[0]


def flat(items):
    out = []
    for x in items:
        if isinstance(x, list):
            out.append(T('op', '(', 0, 0))
            out.extend(flat(x))
            out.append(T('op', ')', 0, 0))
        else:
            out.append(x)
    return out


# ---------------------------------------------------------------- types
def pgtype(tk, cast=False):
    """T-SQL type tokens -> PostgreSQL type"""
    if not tk:
        return 'text'
    name = (tk[0].v if tk[0].k in ('id', 'qid') else '').upper()
    if name == 'DBO' and len(tk) > 2:
        tk = tk[2:]
        name = tk[0].v.upper()
    args = [x for x in tk[1:] if x.k in ('num', 'id')]
    a = [x.v for x in args]
    if name in ('INT', 'INTEGER'):
        return 'integer'
    if name == 'BIGINT':
        return 'bigint'
    if name in ('SMALLINT', 'TINYINT', 'BIT'):
        return 'smallint'
    if name in ('DECIMAL', 'NUMERIC', 'DEC'):
        if a:
            return 'numeric(%s,%s)' % (a[0], a[1] if len(a) > 1 else 0)
        return 'numeric(18,0)'
    if name == 'MONEY':
        return 'numeric(19,4)'
    if name == 'SMALLMONEY':
        return 'numeric(10,4)'
    if name in ('FLOAT', 'DOUBLE'):
        return 'double precision'
    if name == 'REAL':
        return 'real'
    if name in ('DATETIME', 'SMALLDATETIME', 'DATETIME2', 'DATETIMEOFFSET'):
        return 'timestamp(3)'
    if name in ('DATE', 'TIME'):
        return name.lower()
    if name in ('VARCHAR', 'NVARCHAR', 'SYSNAME', 'CHAR', 'NCHAR', 'TEXT', 'NTEXT', 'XML', 'SQL_VARIANT'):
        if name == 'SYSNAME':
            return 'varchar(128)'
        if name in ('TEXT', 'NTEXT', 'XML', 'SQL_VARIANT') or not a or a[0].upper() == 'MAX':
            return 'text' if (name.endswith('TEXT') or a or name in ('XML', 'SQL_VARIANT') or cast) else (
                'varchar(1)' if not name.endswith('CHAR') or name.endswith('VARCHAR') else 'char(1)')
        return ('char(%s)' if name in ('CHAR', 'NCHAR') else 'varchar(%s)') % a[0]
    if name in ('VARBINARY', 'BINARY', 'IMAGE', 'TIMESTAMP', 'ROWVERSION'):
        return 'bytea'
    if name == 'UNIQUEIDENTIFIER':
        return 'uuid'
    raise SqlErr(2715, "Column, parameter, or variable: Cannot find data type %s." % tk[0].v)


def coerce(v, typ):
    """assign value v to a variable of PG type typ in Python when easy"""
    if v is None:
        return None
    try:
        if typ in ('integer', 'bigint', 'smallint'):
            if isinstance(v, (int, Decimal, float)):
                return int(v)
            if isinstance(v, str):
                return int(v.strip())
        elif typ.startswith('numeric'):
            if isinstance(v, (int, Decimal, float, str)):
                d = Decimal(str(v).strip())
                m = re.match(r'numeric\(\d+,(\d+)\)', typ)
                return d.quantize(Decimal(1).scaleb(-int(m.group(1)))) if m else d
        elif typ.startswith('varchar') or typ.startswith('char') or typ == 'text':
            if isinstance(v, datetime.datetime):
                return None
            s = v if isinstance(v, str) else (format(v, 'f') if isinstance(v, Decimal) else str(v))
            m = re.match(r'(?:var)?char\((\d+)\)', typ)
            return s[:int(m.group(1))] if m else s
        elif typ.startswith('timestamp') and isinstance(v, datetime.datetime):
            return v
        elif typ == 'double precision' and isinstance(v, (int, float, Decimal)):
            return float(v)
    except (ValueError, decimal.InvalidOperation):
        raise SqlErr(245, "Conversion failed when converting the value '%s' to data type %s." % (v, typ))
    return NotImplemented


def lit(v):
    if v is None:
        return 'NULL'
    if isinstance(v, bool):
        return '1' if v else '0'
    if isinstance(v, int):
        return str(v) if v >= 0 else '(%d)' % v
    if isinstance(v, Decimal):
        s = format(v, 'f')
        return s if v >= 0 else '(%s)' % s
    if isinstance(v, float):
        return "'%r'::float8" % v
    if isinstance(v, datetime.datetime):
        return "'%s'::timestamp" % v.isoformat(' ')
    if isinstance(v, datetime.date):
        return "'%s'::date" % v.isoformat()
    if isinstance(v, (bytes, bytearray, memoryview)):
        return "'\\x%s'::bytea" % bytes(v).hex()
    if isinstance(v, uuid.UUID):
        return "'%s'::uuid" % v
    return "'" + str(v).replace('\x00', '').replace("'", "''") + "'"


# ---------------------------------------------------------------- expression translator
HINTS = {'NOLOCK', 'READUNCOMMITTED', 'ROWLOCK', 'UPDLOCK', 'HOLDLOCK', 'READPAST', 'TABLOCK',
         'TABLOCKX', 'PAGLOCK', 'XLOCK', 'NOWAIT', 'SERIALIZABLE', 'READCOMMITTED', 'REPEATABLEREAD', 'INDEX'}
DATEPARTS = {'YEAR': 'year', 'YY': 'year', 'YYYY': 'year', 'QUARTER': 'quarter', 'QQ': 'quarter',
             'MONTH': 'month', 'MM': 'month', 'M': 'month', 'DAYOFYEAR': 'dayofyear', 'DY': 'dayofyear',
             'DAY': 'day', 'DD': 'day', 'D': 'day', 'WEEK': 'week', 'WK': 'week', 'WW': 'week',
             'WEEKDAY': 'weekday', 'DW': 'weekday', 'HOUR': 'hour', 'HH': 'hour', 'MINUTE': 'minute',
             'MI': 'minute', 'N': 'minute', 'SECOND': 'second', 'SS': 'second', 'S': 'second',
             'MILLISECOND': 'millisecond', 'MS': 'millisecond'}
PGRESERVED = {'LIMIT', 'OFFSET', 'ANALYSE', 'ANALYZE', 'ARRAY', 'ASYMMETRIC', 'BOTH', 'DO', 'LATERAL',
              'LEADING', 'LOCALTIME', 'LOCALTIMESTAMP', 'ONLY', 'PLACING', 'RETURNING', 'SYMMETRIC',
              'TRAILING', 'VARIADIC', 'WINDOW', 'VERBOSE', 'ILIKE', 'SIMILAR', 'NOTNULL', 'FREEZE'}
CLAUSE = {'FROM', 'WHERE', 'GROUP', 'ORDER', 'HAVING', 'UNION', 'EXCEPT', 'INTERSECT', 'INTO', 'OPTION', 'FOR'}
SIMPLEFN = {'GETDATE': 'getdate()', 'SYSDATETIME': 'getdate()', 'GETUTCDATE': "(now() at time zone 'utc')::timestamp(3)",
            'NEWID': 'gen_random_uuid()', 'CURRENT_TIMESTAMP': 'getdate()', 'SYSUTCDATETIME': "(now() at time zone 'utc')::timestamp(3)"}
RENAME = {'ISNULL': 'COALESCE', 'LEN': 'tsql_len', 'FORMAT': 'tsql_format', 'DATALENGTH': 'octet_length',
          'REPLICATE': 'repeat', 'CHARINDEX': 'charindex', 'SPACE': 'tsql_space', 'STR': 'tsql_str',
          'CEILING': 'ceil', 'SQUARE': 'tsql_square', 'ATN2': 'atan2', 'LOG': 'ln', 'RAND': 'random'}


class Tr:
    """renders grouped T-SQL tokens as PostgreSQL text"""

    def __init__(self, sess, vars=None, plpgsql=False, subst=None):
        self.s, self.plpgsql, self.subst = sess, plpgsql, subst or {}
        self.vars = vars

    def var(self, t):
        name = t.v.lower()
        if name in self.subst:
            return '(' + self.subst[name] + ')'
        if name.startswith('@@'):
            return lit(self.s.globalvar(name))
        if self.plpgsql:
            return 'v_' + name[1:]
        if self.vars is None or name not in self.vars:
            raise SqlErr(137, 'Must declare the scalar variable "%s".' % t.v, 15, 2)
        return lit(self.vars[name][1])

    def ident(self, t):
        self.s.seen_name(t.v)
        if t.k == 'qid':
            return '"' + t.v.lower().replace('"', '""') + '"'
        if t.v.startswith('#'):
            return 'tmp_' + t.v.lstrip('#').lower()
        if t.u in PGRESERVED:
            return '"' + t.v.lower() + '"'
        return t.v

    def r(self, items):
        """items: list of T / list(group). returns string"""
        if self.s.harmonize and any(isk(x, 'UNION', 'EXCEPT', 'INTERSECT') for x in items):
            h = self.harmonized(items)
            if h:
                return h
        return self.r1(items)

    def harmonized(self, items):
        """UNION branches whose column types differ get cast to the type SQL Server would pick"""
        parts, cur, seps = [], [], []
        for x in items:
            if isk(x, 'UNION', 'EXCEPT', 'INTERSECT'):
                parts.append(cur)
                cur = []
                seps.append(x.u)
            elif isk(x, 'ALL') and cur == []:
                seps[-1] += ' ALL'
            else:
                cur.append(x)
        parts.append(cur)
        tail = []
        o = next((k for k, x in enumerate(parts[-1]) if isk(x, 'ORDER')), None)
        if o is not None:
            parts[-1], tail = parts[-1][:o], parts[-1][o:]
        sqls = [self.r1(p) for p in parts]
        try:
            descs = [self.s.q('SELECT * FROM (%s) tds_d LIMIT 0' % b).description for b in sqls]
        except SqlErr:
            return None
        rank = {16: 0, 21: 1, 23: 2, 20: 3, 1700: 4, 700: 5, 701: 5, 1082: 6, 1114: 7}
        names = {16: 'smallint', 21: 'smallint', 23: 'integer', 20: 'bigint', 1700: 'numeric', 700: 'float8',
                 701: 'float8', 1082: 'date', 1114: 'timestamp(3)'}
        cols = [d.name for d in descs[0]]
        target = []
        for k in range(len(cols)):
            codes = [d[k].type_code for d in descs if k < len(d)]
            best = max(codes, key=lambda c: rank.get(c, -1))
            target.append(None if len(set(codes)) == 1 else names.get(best, 'text'))
        if not any(target):
            return None
        alias = ', '.join('"%s"' % c.replace('"', '') for c in cols)
        sel = ', '.join(('CAST(tds_b."%s" AS %s)' % (c, t) if t else 'tds_b."%s"' % c) for c, t in zip(cols, target))
        out = ['SELECT %s FROM (%s) tds_b(%s)' % (sel, b, alias) for b in sqls]
        s = out[0]
        for sep, b in zip(seps, out[1:]):
            s += ' %s %s' % (sep, b)
        return s + (' ' + self.r1(tail) if tail else '')

    def r1(self, items):
        out = []
        n = len(items)
        i = 0
        limit = None
        sel = False        # inside a select list
        item_start = False
        apply_pending = 0  # waiting to add ON TRUE
        while i < n:
            x = items[i]
            nx = items[i + 1] if i + 1 < n else None
            if isinstance(x, list):
                out.append('(' + self.r(x) + ')')
                i += 1
                if apply_pending == 1:
                    apply_pending = 2
                    if isk(items[i] if i < n else None, 'AS'):
                        out.append('AS')
                        i += 1
                    if i < n and isinstance(items[i], T) and items[i].k in ('id', 'qid') and not isk(items[i], 'ON', 'WHERE', 'CROSS', 'OUTER', 'LEFT', 'INNER', 'JOIN', 'GROUP', 'ORDER', 'RIGHT', 'FULL'):
                        out.append(self.ident(items[i]))
                        i += 1
                    if i < n and isinstance(items[i], list):
                        out.append('(' + self.r(items[i]) + ')')
                        i += 1
                    out.append('ON TRUE')
                    apply_pending = 0
                item_start = False
                continue
            k = x.k
            if k == 'str':
                out.append(lit(x.v))
            elif k == 'num':
                out.append(x.v)
            elif k == 'hex':
                out.append("'\\x%s'::bytea" % x.v[2:])
            elif k == 'var':
                if sel and item_start and isop(nx, '='):
                    raise SqlErr(141, 'A SELECT statement that assigns a value to a variable must not be combined with data-retrieval operations.', 15)
                out.append(self.var(x))
            elif k == 'op':
                v = x.v
                if v == ';':
                    pass
                elif v == ',' and sel:
                    out.append(',')
                    item_start = True
                    i += 1
                    continue
                elif v == '.':
                    out.append('.')
                elif v in ('!<', '!>'):
                    out.append('>=' if v == '!<' else '<=')
                else:
                    out.append(v)
            elif k == 'qid' or k == 'id':
                u = x.u
                # schema / database qualification
                if isop(nx, '.'):
                    low = x.v.lower()
                    if low == 'dbo' or low == 'sys' and False:
                        i += 2
                        continue
                    if i + 2 < n and isop(items[i + 2], '.') :   # db..t
                        out.append(self.s.dbschema(x.v) + '.')
                        i += 3
                        continue
                    if i + 3 < n and isinstance(items[i + 2], T) and items[i + 2].v.lower() == 'dbo' and isop(items[i + 3], '.'):
                        out.append(self.s.dbschema(x.v) + '.')
                        i += 4
                        continue
                    if low == 'information_schema' and i + 2 < n:
                        out.append('sys.information_schema_' + items[i + 2].v.lower())
                        i += 3
                        continue
                    out.append('"' + low + '"' if k == 'qid' else x.v)
                    i += 1
                    continue
                if k == 'qid':
                    if sel and item_start and isop(nx, '='):
                        i = self.alias_item(items, i, out)
                        item_start = False
                        continue
                    out.append(self.ident(x))
                    item_start = False
                    i += 1
                    continue
                if u in ('SELECT',):
                    out.append('SELECT')
                    sel, item_start = True, True
                    i += 1
                    continue
                if u == 'DISTINCT' and sel:
                    out.append('DISTINCT')
                    i += 1
                    continue
                if u == 'TOP':
                    lv = nx
                    i += 2
                    if isinstance(lv, list):
                        limit = self.r(lv)
                    else:
                        limit = self.var(lv) if lv.k == 'var' else lv.v
                    if isk(items[i] if i < n else None, 'PERCENT'):
                        i += 1
                    continue
                if sel and u in CLAUSE:
                    sel = False
                if u == 'WITH' and isinstance(nx, list) and nx and all(isinstance(h, T) and (h.k == 'op' or (h.k == 'id' and h.u in HINTS)) for h in nx):
                    i += 2
                    continue
                if u == 'OPTION' and isinstance(nx, list):
                    i += 2
                    continue
                if u in ('CROSS', 'OUTER') and isk(nx, 'APPLY'):
                    out.append('CROSS JOIN LATERAL' if u == 'CROSS' else 'LEFT JOIN LATERAL')
                    apply_pending = 1 if u == 'OUTER' else 0
                    i += 2
                    continue
                if u == 'UNPIVOT' and isinstance(nx, list):
                    q = out[-1]
                    g = nx
                    cols = [flat(c)[0] for c in split_top(g[4])]
                    vals = ', '.join("(%s, %s.%s)" % (lit(c.v), q, self.ident(c)) for c in cols)
                    out.append('CROSS JOIN LATERAL (SELECT * FROM (VALUES %s) tds_v(%s, %s) WHERE %s IS NOT NULL)'
                               % (vals, self.ident(g[2]), self.ident(g[0]), self.ident(g[0])))
                    i += 2
                    continue
                if sel and item_start and isop(nx, '=') and not u in ('CASE', 'NOT', 'EXISTS'):
                    i = self.alias_item(items, i, out)
                    item_start = False
                    continue
                if isinstance(nx, list) and x.k == 'id':
                    f = self.func(u, x, nx)
                    if f is not None:
                        out.append(f)
                        i += 2
                        item_start = False
                        continue
                if u in SIMPLEFN and not isinstance(nx, list):
                    out.append(SIMPLEFN[u])
                elif u == 'CURRENT_USER' or u == 'SYSTEM_USER' or u == 'USER':
                    out.append(lit(self.s.user))
                else:
                    out.append(self.ident(x) if u not in ('SELECT',) else u)
            item_start = False
            i += 1
        s = ''
        for p in out:
            if s and not (s.endswith('.') or p == '.' or p.startswith('.')):
                s += ' '
            s += p
        if limit is not None:
            s += ' LIMIT ' + limit
        return s

    def alias_item(self, items, i, out):
        alias = items[i]
        j = i + 2
        expr = []
        while j < len(items):
            y = items[j]
            if isinstance(y, T) and ((y.k == 'op' and y.v == ',') or (y.k == 'id' and y.u in CLAUSE)):
                break
            expr.append(y)
            j += 1
        out.append(self.r(expr) + ' AS ' + self.ident(alias))
        return j

    def args(self, g):
        return [self.r(a) for a in split_top(g)]

    def func(self, u, x, g):
        if u in SIMPLEFN and not g:
            return SIMPLEFN[u]
        if u == 'IIF':
            a = split_top(g)
            return '(CASE WHEN %s THEN %s ELSE %s END)' % (self.r(a[0]), self.r(a[1]), self.r(a[2]))
        if u in ('CAST', 'TRY_CAST'):
            j = max(k for k, y in enumerate(g) if isk(y, 'AS'))
            return 'CAST(%s AS %s)' % (self.r(g[:j]), pgtype(flat(g[j + 1:]), True))
        if u in ('CONVERT', 'TRY_CONVERT'):
            a = split_top(g)
            typ = pgtype(flat(a[0]), True)
            e = self.r(a[1])
            if len(a) > 2:
                return 'tsql_convert(%s, %s, %s)' % (lit(typ), e, self.r(a[2]))
            return 'CAST(%s AS %s)' % (e, typ)
        if u in ('DATEDIFF', 'DATEADD', 'DATEPART', 'DATENAME', 'DATEDIFF_BIG', 'DATETRUNC'):
            a = split_top(g)
            p = DATEPARTS.get(flat(a[0])[0].v.upper().strip("'"), flat(a[0])[0].v.lower())
            rest = [self.r(y) for y in a[1:]]
            if u in ('DATEPART', 'DATENAME') and p == 'weekday':
                rest.append(str(self.s.datefirst))
            if u == 'DATENAME':
                rest.append(lit(self.s.language))
            return '%s(%s, %s)' % (u.lower().replace('_big', ''), lit(p), ', '.join(rest))
        if u in ('COUNT', 'COUNT_BIG') and len(g) == 1 and isop(g[0], '*'):
            return 'count(*)::int' if u == 'COUNT' else 'count(*)'
        if u == 'COUNT':
            return 'count(%s)::int' % self.r(g)
        if u in ('ERROR_MESSAGE', 'ERROR_NUMBER', 'ERROR_SEVERITY', 'ERROR_STATE', 'ERROR_LINE', 'ERROR_PROCEDURE'):
            e = self.s.last_error
            return lit({'ERROR_MESSAGE': e and e.msg, 'ERROR_NUMBER': e and e.number, 'ERROR_SEVERITY': e and e.cls,
                        'ERROR_STATE': e and e.state}.get(u))
        if u == 'SCOPE_IDENTITY' or u == 'IDENT_CURRENT':
            return 'lastval()'
        if u == 'OBJECT_ID' and not self.plpgsql:
            a = self.args(g)
            return 'object_id(%s)' % ', '.join(a)
        if u in RENAME:
            return '%s(%s)' % (RENAME[u], ', '.join(self.args(g)) if g else '')
        if u == 'CHOOSE':
            a = self.args(g)
            return '(CASE %s %s END)' % (a[0], ' '.join('WHEN %d THEN %s' % (k + 1, v) for k, v in enumerate(a[1:])))
        return None


# ---------------------------------------------------------------- sessions
_names = {}
_names_lock = threading.Lock()


def better(old, new):
    return old is None or (new != new.upper() and new != new.lower() and (old == old.upper() or old == old.lower()))


class Session:
    """one client connection: a PostgreSQL connection plus T-SQL session state"""

    def __init__(self, pgconnect, db, user, host='localhost'):
        self.conn = pgconnect()
        self.conn.autocommit = True
        self.user, self.host = user, host
        self.db = None
        self.nocount = False
        self.datefirst = 7
        self.language = 'us_english'
        self.rowcount = 0
        self.fetch_status = -1
        self.trancount = 0
        self.last_error = None
        self.cursors = {}
        self.out = []
        self.local_names = {}
        self.depth = 0
        self.procs = {}
        self.identity = None
        self.harmonize = False
        with self.conn.cursor() as c:
            c.execute("SET client_min_messages = warning")
            c.execute("SELECT set_config('tds.machinename', %s, false)", (host,))
            if not _names:
                c.execute("SELECT lname, name FROM sys.names")
                with _names_lock:
                    _names.update(dict(c.fetchall()))
        self.use(db or 'master', env=False)
        self.initial_db = self.db

    def reset(self):
        if self.trancount:
            self.q('ROLLBACK')
        self.trancount = 0
        self.nocount, self.datefirst, self.language, self.cursors = False, 7, 'us_english', {}
        self.q("SET DateStyle = 'ISO, YMD'")
        self.use(self.initial_db, env=False)

    # --------------------------------------------------------- helpers
    def q(self, sql, fetch=False):
        c = self.conn.cursor()
        try:
            c.execute(sql)
        except psycopg2.Error as e:
            raise pgerr(e)
        finally:
            self.notices()
        if fetch:
            r = c.fetchall()
            c.close()
            return r
        return c

    def notices(self):
        for m in self.conn.notices:
            m = m.strip()
            m = re.sub(r'^(NOTICE|INFO|WARNING):\s+', '', m)
            if m.startswith('TDSINFO:'):
                m = m[8:]
            self.out.append(('info', 0, m, 0))
        del self.conn.notices[:]

    def globalvar(self, name):
        return {'@@rowcount': self.rowcount, '@@fetch_status': self.fetch_status, '@@trancount': self.trancount,
                '@@error': self.last_error.number if self.last_error else 0, '@@identity': self.identity,
                '@@version': 'Microsoft SQL Server 2019 (stand-in on PostgreSQL)', '@@servername': self.host,
                '@@spid': self.conn.get_backend_pid() % 32000, '@@language': self.language,
                '@@datefirst': self.datefirst}.get(name)

    def seen_name(self, n):
        ln = n.lower()
        if better(self.local_names.get(ln), n):
            self.local_names[ln] = n

    def dbschema(self, name):
        return '"' + name.lower().replace('"', '') + '"'

    def remember_names(self):
        new = {}
        with _names_lock:
            for ln, n in self.local_names.items():
                if better(_names.get(ln), n):
                    _names[ln] = n
                    new[ln] = n
        for ln, n in new.items():
            self.q("INSERT INTO sys.names VALUES (%s, %s) ON CONFLICT (lname) DO UPDATE SET name = EXCLUDED.name"
                   % (lit(ln), lit(n)))

    def colname(self, n):
        if n == '?column?':
            return ''
        return self.local_names.get(n) or _names.get(n) or n

    def use(self, name, env=True):
        r = self.q("SELECT name FROM sys.dbs WHERE name = %s" % lit(name), True)
        if not r:
            raise SqlErr(911, "Database '%s' does not exist. Make sure that the name is entered correctly." % name, 16)
        old = self.db
        self.db = r[0][0]
        self.q('SET search_path TO %s, sys, pg_catalog' % self.dbschema(self.db))
        if env:
            self.out.append(('envdb', self.db, old or self.db))
            self.out.append(('info', 5701, "Changed database context to '%s'." % self.db, 0))

    # --------------------------------------------------------- entry points
    def batch(self, sql, params=None):
        """runs a batch; params: dict name->(pgtype, value). Returns list of output events."""
        self.out = []
        try:
            self.run_text(sql, params or {})
        except SqlErr as e:
            self.error(e)
        except (Return, Break, Continue):
            pass
        except Exception as e:
            import traceback
            traceback.print_exc()
            self.error(SqlErr(50000, 'stand-in internal error: %r' % e))
        return self.out

    def error(self, e):
        self.last_error = e
        self.out.append(('error', e.number, e.msg, e.cls, e.state))
        if self.trancount and self.conn.get_transaction_status() == psycopg2.extensions.TRANSACTION_STATUS_INERROR:
            self.q('ROLLBACK')
            self.trancount = 0

    def run_text(self, sql, vars):
        self.local_names = {}
        toks = tokenize(sql)
        tree = Parser(toks, sql).block()
        self.run_block(tree, vars, sql)

    def run_block(self, stmts, vars, src):
        for st in stmts:
            self.run(st, vars, src)

    def done(self, count=None, cmd=0xC1, inproc=False):
        self.out.append(('done', count if not self.nocount else None, cmd, inproc or self.depth > 0))

    def run(self, st, vars, src):
        kind = st[0]
        if kind == 'sql':
            self.sql(st[1], vars)
        elif kind == 'if':
            if self.truth(st[1], vars):
                self.run(st[2], vars, src)
            elif st[3] is not None:
                self.run(st[3], vars, src)
        elif kind == 'block':
            self.run_block(st[1], vars, src)
        elif kind == 'while':
            n = 0
            while self.truth(st[1], vars):
                n += 1
                if n > 1000000:
                    raise SqlErr(50000, 'WHILE loop runs too long')
                try:
                    self.run(st[2], vars, src)
                except Break:
                    break
                except Continue:
                    continue
        elif kind == 'declare':
            for name, typ, init in st[1]:
                t = pgtype(typ)
                vars[name.lower()] = (t, None)
                if init:
                    self.assign(vars, name, '=', init)
        elif kind == 'set':
            self.assign(vars, st[1], st[2], st[3])
        elif kind == 'setopt':
            self.setopt(st[1])
        elif kind == 'selassign':
            self.selassign(st[1], vars)
        elif kind == 'exec':
            self.exec_(st[1], vars)
        elif kind == 'print':
            v = self.value(st[1], vars)
            self.out.append(('info', 0, '' if v is None else (format(v, 'f') if isinstance(v, Decimal) else str(v)), 0))
        elif kind == 'use':
            self.use(st[1])
        elif kind == 'return':
            raise Return()
        elif kind == 'break':
            raise Break()
        elif kind == 'continue':
            raise Continue()
        elif kind == 'try':
            sp = self.trancount > 0
            if sp:
                self.q('SAVEPOINT tds_try')
            try:
                self.run_block(st[1], vars, src)
            except SqlErr as e:
                if sp:
                    self.q('ROLLBACK TO SAVEPOINT tds_try')
                self.last_error = e
                self.run_block(st[2], vars, src)
        elif kind == 'begintran':
            if not self.trancount:
                self.q('BEGIN')
                self.out.append(('envtx', 'begin'))
            self.trancount += 1
            self.done()
        elif kind == 'commit':
            if not self.trancount:
                raise SqlErr(3902, 'The COMMIT TRANSACTION request has no corresponding BEGIN TRANSACTION.')
            self.trancount -= 1
            if not self.trancount:
                self.q('COMMIT')
                self.out.append(('envtx', 'commit'))
            self.done()
        elif kind == 'rollback':
            if not self.trancount:
                raise SqlErr(3903, 'The ROLLBACK TRANSACTION request has no corresponding BEGIN TRANSACTION.')
            self.trancount = 0
            self.q('ROLLBACK')
            self.out.append(('envtx', 'rollback'))
            self.done()
        elif kind == 'cursordecl':
            self.cursors[st[1]] = [st[2], None, 0]
        elif kind == 'cursor':
            self.cursor_op(st[1], vars)
        elif kind == 'raise':
            self.raise_(st[1], vars)
        elif kind in ('create_proc', 'create_trigger', 'create_view', 'create_function'):
            self.create_obj(kind, st[1], st[2], src)
        elif kind in ('noop', 'go'):
            pass
        else:
            raise SqlErr(50000, 'unsupported statement ' + kind)

    # --------------------------------------------------------- values
    def expr_sql(self, toks, vars):
        return Tr(self, vars).r(group(toks))

    def value(self, toks, vars):
        if len(toks) == 1:
            t = toks[0]
            if t.k == 'str':
                return t.v
            if t.k == 'num':
                return Decimal(t.v) if '.' in t.v or 'e' in t.v.lower() else int(t.v)
            if t.k == 'var' and not t.v.startswith('@@'):
                if t.v.lower() not in vars:
                    raise SqlErr(137, 'Must declare the scalar variable "%s".' % t.v, 15, 2)
                return vars[t.v.lower()][1]
            if isk(t, 'NULL'):
                return None
        r = self.q('SELECT ' + self.expr_sql(toks, vars), True)
        return r[0][0] if r else None

    def truth(self, toks, vars):
        r = self.q('SELECT CASE WHEN %s THEN 1 ELSE 0 END' % self.expr_sql(toks, vars), True)
        return r[0][0] == 1

    def assign(self, vars, name, op, toks):
        key = name.lower()
        if key not in vars:
            raise SqlErr(137, 'Must declare the scalar variable "%s".' % name, 15, 2)
        typ = vars[key][0]
        if op != '=':
            toks = [T('var', name, 0, 0), T('op', op[0], 0, 0), T('op', '(', 0, 0)] + list(toks) + [T('op', ')', 0, 0)]
        v = self.value(toks, vars)
        self.setvar(vars, key, v)

    def setvar(self, vars, key, v):
        typ = vars[key][0]
        c = coerce(v, typ)
        if c is NotImplemented:
            r = self.q('SELECT CAST(%s AS %s)' % (lit(v), typ), True)
            c = r[0][0]
        vars[key] = (typ, c)

    def setopt(self, tk):
        w = [x.v.upper() for x in tk[1:]]
        if not w:
            return
        if w[0] == 'NOCOUNT':
            self.nocount = w[1] == 'ON'
        elif w[0] == 'DATEFORMAT':
            order = w[1].strip("'")
            self.q("SET DateStyle = 'ISO, %s'" % {'DMY': 'DMY', 'MDY': 'MDY'}.get(order, 'YMD'))
        elif w[0] == 'DATEFIRST':
            self.datefirst = int(w[1])
        elif w[0] == 'LANGUAGE':
            self.language = tk[2].v
        elif w[0] == 'IDENTITY_INSERT':
            t = Tr(self, {}).r(group(tk[2:-1]))
            r = self.q("SELECT attname FROM pg_attribute WHERE attrelid = %s::regclass AND attidentity <> ''" % lit(t), True)
            if r:
                self.q("SELECT setval(pg_get_serial_sequence(%s, %s), coalesce((SELECT max(%s) FROM %s), 0) + 1, false)"
                       % (lit(t), lit(r[0][0]), r[0][0], t))

    # --------------------------------------------------------- SELECT @v = ...
    def selassign(self, tk, vars):
        items = group(tk)
        j = 1
        if isk(items[1], 'TOP'):
            j = 3
        end = j
        while end < len(items) and not (isinstance(items[end], T) and items[end].k == 'id' and items[end].u in CLAUSE):
            end += 1
        assigns = []
        for it in split_top(items[j:end]):
            v, op = it[0], it[1].v
            assigns.append((v.v.lower(), op, it[2:]))
        rest = items[end:]
        tr = Tr(self, vars)
        accum = [a for a in assigns if a[1] == '+=' or (a[2] and isinstance(a[2][0], T) and a[2][0].k == 'var'
                                                         and a[2][0].v.lower() == a[0] and isop(a[2][1] if len(a[2]) > 1 else None, '+'))]
        cols = []
        for name, op, e in assigns:
            if name not in vars:
                raise SqlErr(137, 'Must declare the scalar variable "%s".' % name, 15, 2)
            if (name, op, e) in accum and op == '=':
                e = e[2:]
            cols.append(tr.r(e))
        sql = 'SELECT ' + ', '.join(cols) + (' ' + tr.r(rest) if rest else '')
        if isk(items[1], 'TOP'):
            sql += ' LIMIT ' + tr.r([items[2]])
        rows = self.q(sql, True)
        for row in rows:
            for (name, op, e), v in zip(assigns, row):
                if (name, op, e) in accum:
                    old = vars[name][1]
                    if old is None or v is None:
                        v = None
                    elif isinstance(old, str):
                        v = old + (v if isinstance(v, str) else str(v))
                    else:
                        v = old + v
                self.setvar(vars, name, v)
        self.rowcount = len(rows)
        self.done(len(rows))

    # --------------------------------------------------------- generic statement
    def sql(self, tk, vars):
        from tsql_ddl import translate
        stmts, kind = translate(self, tk, vars)
        c = None
        sp = self.trancount > 0
        for s in stmts:
            if isinstance(s, tuple):   # callback
                s[0](*s[1:])
                continue
            if sp:
                self.q('SAVEPOINT tds_stmt')
            try:
                c = self.conn.cursor()
                c.execute(s)
            except psycopg2.Error as e:
                self.notices()
                if sp:
                    self.q('ROLLBACK TO SAVEPOINT tds_stmt')
                if e.pgcode == '42804' and 'UNION' in str(e) and not self.harmonize:
                    self.harmonize = True
                    try:
                        return self.sql(tk, vars)
                    finally:
                        self.harmonize = False
                raise pgerr(e)
            self.notices()
        if kind == 'ddl':
            self.remember_names()
        if c is None:
            self.done(None, 0)
            return
        if kind == 'assignupdate':
            rows = c.fetchall() if c.description else []
            names = vars.pop('__assign__', [])
            for row in rows:
                for n, v in zip(names, row):
                    self.setvar(vars, n, v)
            self.rowcount = len(rows)
            self.done(len(rows), 0xC5)
        elif c.description is not None:
            rows = c.fetchall()
            cols = [(self.colname(d.name), d.type_code, d.precision, d.scale, d.internal_size) for d in c.description]
            self.out.append(('rows', cols, rows))
            self.rowcount = len(rows)
            self.out.append(('done', len(rows), 0xC1, self.depth > 0))
        else:
            n = c.rowcount if c.rowcount >= 0 else 0
            self.rowcount = n
            if kind in ('dml',):
                self.done(n, {'INSERT': 0xC3, 'DELETE': 0xC4}.get(tk[0].u if tk[0].k == 'id' else '', 0xC5))
            else:
                self.done(None, 0)

    # --------------------------------------------------------- EXEC
    def exec_(self, tk, vars):
        items = tk[1:]
        if items and isop(items[0], '('):      # EXEC (@sql) / EXEC ('...')
            v = self.value(tk[2:-1], vars)
            self.nested(v, {})
            return
        ret = None
        if len(items) > 1 and items[0].k == 'var' and isop(items[1], '='):
            ret = items[0].v.lower()
            items = items[2:]
        # procedure name
        j = 0
        parts = []
        while j < len(items) and (items[j].k in ('id', 'qid') or isop(items[j], '.')):
            if items[j].k != 'op':
                parts.append(items[j].v)
            j += 1
        if not parts and j < len(items) and items[j].k == 'var':
            parts = [str(vars.get(items[j].v.lower(), (0, ''))[1])]
            j += 1
        name = parts[-1] if parts else ''
        args = split_top(items[j:])
        args = [a for a in args if a]
        vals = []
        for a in args:
            out = False
            if isk(a[-1], 'OUTPUT', 'OUT'):
                a = a[:-1]
                out = True
            if len(a) > 2 and a[0].k == 'var' and isop(a[1], '='):
                vals.append((a[0].v.lower(), self.arg_value(a[2:], vars), out, a[2]))
            else:
                vals.append((None, self.arg_value(a, vars), out, a[0]))
        low = name.lower()
        if low == 'sp_executesql':
            sql = vals[0][1] if vals else ''
            params = {}
            if len(vals) > 1:
                decl = parse_param_decl(vals[1][1] or '')
                pos = 0
                for (pname, v, out, t0) in vals[2:]:
                    if pname is None:
                        pname = decl[pos][0]
                    pos += 1
                    typ = dict(decl).get(pname, 'text')
                    params[pname] = (typ, v)
                for pname, typ in decl:
                    params.setdefault(pname, (typ, None))
            self.nested(sql, params)
            return
        if low in ('sp_reset_connection',):
            return
        status = self.call_proc(parts, vals)
        if ret:
            self.setvar(vars, ret, status)

    def arg_value(self, a, vars):
        if len(a) == 1 and a[0].k == 'id' and not isk(a[0], 'NULL', 'DEFAULT'):
            return a[0].v      # bare word argument
        if isk(a[0], 'DEFAULT'):
            return Default
        return self.value(a, vars)

    def nested(self, sql, params):
        saved = self.local_names
        self.depth += 1
        try:
            toks = tokenize(sql or '')
            tree = Parser(toks, sql).block()
            self.run_block(tree, dict(params), sql)
        except Return:
            pass
        finally:
            self.depth -= 1
            self.local_names.update(saved)

    def call_proc(self, parts, vals):
        name = parts[-1]
        db = parts[0] if len(parts) == 3 else self.db
        r = self.q("SELECT src FROM sys.procs WHERE db = %s AND name = %s" % (lit(db), lit(name)), True)
        if not r:
            raise SqlErr(2812, "Could not find stored procedure '%s'." % '.'.join(parts), 16, 62)
        src = r[0][0]
        toks = tokenize(src)
        params, body = proc_header(toks)
        vars = {}
        for k, (pname, typ, default) in enumerate(params):
            vars[pname] = (typ, None)
        given = {}
        for k, (pname, v, out, t0) in enumerate(vals):
            if pname is None:
                if k >= len(params):
                    raise SqlErr(8144, 'Procedure or function %s has too many arguments specified.' % name)
                pname = params[k][0]
            if pname not in vars:
                raise SqlErr(8145, '%s is not a parameter for procedure %s.' % (pname, name))
            given[pname] = v
        for pname, typ, default in params:
            v = given.get(pname, Default)
            if v is Default:
                if default is None:
                    raise SqlErr(201, "Procedure or function '%s' expects parameter '%s', which was not supplied." % (name, pname), 16, 4)
                v = self.value(default, {})
            self.setvar(vars, pname, v)
        saved = (self.nocount, self.local_names)
        self.depth += 1
        status = 0
        try:
            tree = Parser(body, src).block()
            self.run_block(tree, vars, src)
        except Return:
            pass
        finally:
            self.depth -= 1
            self.nocount = saved[0]
            self.local_names = saved[1]
        return status

    # --------------------------------------------------------- cursors / raise
    def cursor_op(self, tk, vars):
        op = tk[0].u
        if op == 'FETCH':
            j = 1
            while not (tk[j].k in ('id', 'qid') and not isk(tk[j], 'NEXT', 'FROM', 'GLOBAL', 'PRIOR', 'FIRST', 'LAST')):
                j += 1
            cur = self.cursors.get(tk[j].v.lower())
            if cur is None or cur[1] is None:
                raise SqlErr(16917, 'Cursor is not open.')
            intov = [x.v.lower() for x in tk[j + 1:] if x.k == 'var']
            if cur[2] < len(cur[1]):
                row = cur[1][cur[2]]
                cur[2] += 1
                for n, v in zip(intov, row):
                    self.setvar(vars, n, v)
                self.fetch_status = 0
            else:
                self.fetch_status = -1
            return
        name = tk[-1].v.lower()
        if name not in self.cursors:
            raise SqlErr(16916, "A cursor with the name '%s' does not exist." % tk[-1].v)
        if op == 'OPEN':
            self.cursors[name][1] = self.q(self.expr_sql(self.cursors[name][0], vars), True)
            self.cursors[name][2] = 0
        elif op == 'CLOSE':
            self.cursors[name][1] = None
        else:
            del self.cursors[name]

    def raise_(self, tk, vars):
        if tk[0].u == 'THROW':
            a = split_top(tk[1:])
            if not tk[1:]:
                raise self.last_error or SqlErr(50000, 'THROW')
            raise SqlErr(int(self.value(a[0], vars)), str(self.value(a[1], vars)), 16, int(self.value(a[2], vars)))
        g = group(tk[1:])
        a = split_top(g[0] if g and isinstance(g[0], list) else g)
        msg = self.value(flat(a[0]), vars)
        sev = int(self.value(flat(a[1]), vars)) if len(a) > 1 else 16
        args = [self.value(flat(x), vars) for x in a[3:]]
        if isinstance(msg, str) and args:
            k = iter(args)
            msg = re.sub(r'%[-+ 0#]*\d*(?:\.\d+)?[dsiuxXo]', lambda m: str(next(k, '')), msg)
        if sev <= 10:
            self.out.append(('info', 50000, str(msg), sev))
        else:
            raise SqlErr(50000, str(msg), sev)

    def create_obj(self, kind, tk, verb, src):
        from tsql_ddl import create_object
        create_object(self, kind, tk, verb, src)
        self.remember_names()
        self.done(None, 0)


class _Default:
    pass


Default = _Default()


def proc_header(toks):
    """CREATE PROC name params AS body -> ([(name, pgtype, default_tokens)], body_tokens)"""
    i = 2
    while not (toks[i].k in ('id', 'qid') and not isop(toks[i + 1], '.')):
        i += 1
    i += 1
    if isop(toks[i], '('):
        i += 1
    params = []
    depth = 0
    cur = []
    while i < len(toks):
        x = toks[i]
        if depth == 0 and isk(x, 'AS', 'WITH') and not (cur and cur[-1].k == 'var'):
            break
        if isop(x, '('):
            depth += 1
        elif isop(x, ')'):
            depth -= 1
        if depth == 0 and isop(x, ','):
            params.append(cur)
            cur = []
        elif depth >= 0:
            cur.append(x)
        i += 1
    if cur:
        params.append(cur)
    while not isk(toks[i], 'AS'):
        i += 1
    body = toks[i + 1:]
    out = []
    for p in params:
        p = [x for x in p if not isk(x, 'OUTPUT', 'OUT', 'READONLY')]
        if not p or p[0].k != 'var':
            continue
        j = 1
        if isk(p[1], 'AS'):
            j = 2
        k = j + 1
        if k < len(p) and isop(p[k], '('):
            while not isop(p[k], ')'):
                k += 1
            k += 1
        default = p[k + 1:] if k < len(p) and isop(p[k], '=') else None
        out.append((p[0].v.lower(), pgtype(p[j:k]), default))
    return out, body


def parse_param_decl(s):
    out = []
    for item in split_top(group(tokenize(s))):
        f = flat(item)
        if not f:
            continue
        j = 1
        if isk(f[1], 'AS'):
            j = 2
        typ = [x for x in f[j:] if not isk(x, 'OUTPUT', 'OUT')]
        out.append((f[0].v.lower(), pgtype(typ)))
    return out


PGERR = {'42P01': (208, "Invalid object name '%s'."), '42703': (207, "Invalid column name '%s'."),
         '42P07': (2714, "There is already an object named '%s' in the database."),
         '42701': (2705, "Column names in each table must be unique. Column name '%s' is specified more than once."),
         '42883': (195, "'%s' is not a recognized built-in function name."),
         '23505': (2627, "Violation of PRIMARY KEY constraint '%s'. Cannot insert duplicate key."),
         '23502': (515, 'Cannot insert the value NULL into column %s; column does not allow nulls. INSERT fails.'),
         '22012': (8134, 'Divide by zero error encountered.'),
         '22001': (8152, 'String or binary data would be truncated.'),
         '22003': (8115, 'Arithmetic overflow error converting expression to data type numeric.'),
         '22P02': (245, 'Conversion failed: %s'), '22007': (241, 'Conversion failed when converting date and/or time from character string.'),
         '22008': (242, 'The conversion of a varchar data type to a datetime data type resulted in an out-of-range value.'),
         '23503': (547, 'The statement conflicted with a FOREIGN KEY constraint. %s'),
         '42601': (102, 'Incorrect syntax: %s')}


def pgerr(e):
    code = e.pgcode or ''
    msg = (e.pgerror or str(e)).strip()
    m0 = re.sub(r'^ERROR:\s+', '', msg.split('\n')[0])
    if code in PGERR:
        num, fmt = PGERR[code]
        arg = re.search(r'"([^"]+)"', m0) or re.search(r'column ([\w.]+) does not exist', m0)
        a = arg.group(1) if arg else m0
        if '%s' in fmt:
            return SqlErr(num, fmt % (m0 if num in (245, 547, 102) else a), 16 if num != 102 else 15)
        return SqlErr(num, fmt)
    if code == 'P0001':
        return SqlErr(50000, m0)
    return SqlErr(50000, m0)
