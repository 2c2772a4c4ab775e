# Stand-in for the SQL Server engine (part 2): statement-level rewriting of T-SQL DML and DDL
# to PostgreSQL, and CREATE PROCEDURE / TRIGGER / VIEW.  Procedures are kept as T-SQL text
# in sys.procs and run by the interpreter in tsql.py; triggers become plpgsql trigger
# functions with the transition tables named inserted / deleted.
from tsql import (T, Tr, SqlErr, group, flat, split_top, isk, isop, pgtype, lit, Parser,
                  tokenize, proc_header)


def top_index(items, *words, start=0):
    for i in range(start, len(items)):
        x = items[i]
        if isinstance(x, T) and x.k == 'id' and x.u in words:
            return i
    return None


def strip_hints(items):
    out = []
    i = 0
    while i < len(items):
        x = items[i]
        if isk(x, 'WITH') and i + 1 < len(items) and isinstance(items[i + 1], list):
            i += 2
            continue
        out.append(x)
        i += 1
    return out


def name_of(items):
    """last identifier of a (possibly qualified) name"""
    ids = [x for x in items if isinstance(x, T) and x.k in ('id', 'qid')]
    return ids[-1] if ids else None


def translate(s, tk, vars, plpgsql=False):
    """-> ([pg statements or callbacks], kind) kind in select/dml/ddl/assignupdate"""
    tr = Tr(s, vars, plpgsql)
    items = group(tk)
    first = items[0]
    u = first.u if isinstance(first, T) and first.k == 'id' else ''
    if u in ('SELECT', '') or (u == 'WITH' and not plpgsql and _cte_main(items) == 'SELECT'):
        sql = tr.r(items)
        if u == 'WITH':
            sql = 'WITH RECURSIVE' + sql[4:]
        return [sql], 'select'
    if u == 'WITH':
        sql = tr.r(items)
        return ['WITH RECURSIVE' + sql[4:]], 'dml'
    if u == 'INSERT':
        if not isk(items[1], 'INTO'):
            items.insert(1, T('id', 'INTO', 0, 0))
        items = strip_hints(items)
        v = top_index(items, 'VALUES')
        if v is not None and vars and isinstance(items[v - 1], list):
            cols = [name_of(c) for c in split_top(items[v - 1])]
            for row in items[v + 1:]:
                if isinstance(row, list):
                    vals = split_top(row)
                    for k, c in enumerate(cols):
                        if k < len(vals) and _empty_var(vals[k], vars) and c and _is_date(s, tr.r(items[2:v - 1]), c.v):
                            vals[k] = [T('str', '1900-01-01', 0, 0)]
                    row[:] = [y for k, val in enumerate(vals) for y in ([T('op', ',', 0, 0)] if k else []) + val]
        return [tr.r(items)], 'dml'
    if u == 'DELETE':
        if not isk(items[1], 'FROM'):
            f = top_index(items, 'FROM', start=2)
            if f is not None:      # DELETE A FROM T A JOIN ... -> ctid form
                return [_delete_join(tr, items, f)], 'dml'
            items.insert(1, T('id', 'FROM', 0, 0))
        return [tr.r(strip_hints(items))], 'dml'
    if u == 'UPDATE':
        return _update(s, tr, items, vars, plpgsql)
    if u == 'MERGE':
        return [_merge(tr, items)], 'dml'
    if u == 'TRUNCATE':
        return [tr.r(items)], 'dml'
    if u == 'CREATE':
        return _create(s, tr, items)
    if u == 'ALTER':
        return _alter(s, tr, items)
    if u == 'DROP':
        return _drop(s, tr, items)
    if u in ('GRANT', 'DENY', 'REVOKE'):
        return [], 'ddl'
    raise SqlErr(102, "Incorrect syntax near '%s'." % first.v, 15)


def _cte_main(items):
    i = 1
    while i < len(items):
        x = items[i]
        if isinstance(x, T) and x.k == 'id' and x.u in ('SELECT', 'INSERT', 'UPDATE', 'DELETE', 'MERGE') and isinstance(items[i - 1], list):
            return x.u
        i += 1
    return 'SELECT'


def _update(s, tr, items, vars, plpgsql):
    si = top_index(items, 'SET')
    fi = top_index(items, 'FROM', start=si)
    wi = top_index(items, 'WHERE', start=si)
    oi = top_index(items, 'OPTION', start=si)
    end = oi if oi is not None else len(items)
    target = strip_hints(items[1:si])
    setend = min(x for x in (fi, wi, end) if x is not None)
    subst = {}
    sets, assigns = [], []
    for it in split_top(items[si + 1:setend]):
        # @v = col = expr  /  @v = expr  /  [a.]col = expr
        eq = next(k for k, y in enumerate(it) if isop(y, '=', '+=', '-='))
        lhs, op, rhs = it[:eq], it[eq].v, it[eq + 1:]
        t = Tr(s, vars, plpgsql, dict(subst))
        if lhs[0].k == 'var':
            e = t.r(rhs)
            if op != '=':
                e = '%s %s (%s)' % (t.var(lhs[0]), op[0], e)
            subst[lhs[0].v.lower()] = e
            assigns.append((lhs[0].v.lower(), e))
        else:
            col = t.ident(name_of(lhs))
            if _empty_var(rhs, vars) and _is_date(s, tr.r(_find_table(items[fi + 1:], name_of(target).v.lower()) or target if fi else target), name_of(lhs).v):
                rhs = [T('str', '1900-01-01', 0, 0)]
            e = t.r(rhs)
            if op != '=':
                e = '%s %s (%s)' % (col, op[0], e)
            sets.append('%s = %s' % (col, e))
    where = Tr(s, vars, plpgsql, subst).r(items[wi + 1:end]) if wi is not None else None
    tname = name_of(target)
    if fi is None:
        sql = 'UPDATE %s SET %s' % (tr.r(target), ', '.join(sets))
        if where:
            sql += ' WHERE ' + where
    else:
        frm = items[fi + 1:(wi if wi is not None else end)]
        real = _find_table(frm, tname.v.lower())
        if real is None:
            real = target
        sql = 'UPDATE %s AS tds_t SET %s FROM %s WHERE tds_t.ctid = %s.ctid' % (
            tr.r(real), ', '.join(sets), Tr(s, vars, plpgsql, subst).r(frm), tr.ident(tname))
        if where:
            sql += ' AND (%s)' % where
    if not sets:
        # only variable assignments: evaluate as a select
        sql = 'SELECT %s FROM %s' % (', '.join(e for _, e in assigns), Tr(s, vars, plpgsql, subst).r(items[fi + 1:end]) if fi else tr.r(target))
        if where and fi is None:
            sql += ' WHERE ' + where
        if plpgsql:
            return [sql.replace('SELECT', 'SELECT', 1)], 'dml'
        vars['__assign__'] = [a for a, _ in assigns]
        return [sql], 'assignupdate'
    if assigns and not plpgsql:
        sql += ' RETURNING ' + ', '.join(e for _, e in assigns)
        vars['__assign__'] = [a for a, _ in assigns]
        return [sql], 'assignupdate'
    return [sql], 'dml'


def _empty_var(e, vars):
    """an expression that is just a variable holding '' (SQL Server turns '' into 1900-01-01 for dates)"""
    return vars and len(e) == 1 and isinstance(e[0], T) and e[0].k == 'var' and vars.get(e[0].v.lower(), (0, None))[1] == ''


def _is_date(s, table, col):
    try:
        return bool(s.q("SELECT 1 FROM pg_attribute WHERE attrelid = %s::regclass AND attname = %s AND atttypid IN "
                        "('timestamp'::regtype, 'date'::regtype)" % (lit(table), lit(col.lower())), True))
    except Exception:
        return False


def _find_table(frm, alias):
    """tokens of the table named or aliased `alias` in a FROM list"""
    flatf = [x for x in frm]
    for i, x in enumerate(flatf):
        if not (isinstance(x, T) and x.k in ('id', 'qid')):
            continue
        # collect a dotted name starting at i
        j = i
        parts = [x]
        while j + 2 < len(flatf) and isop(flatf[j + 1], '.') and isinstance(flatf[j + 2], T):
            j += 2
            parts.append(flatf[j])
        if i > 0 and not isk(flatf[i - 1], 'FROM', 'JOIN') and not isop(flatf[i - 1], ','):
            continue
        k = j + 1
        if k < len(flatf) and isk(flatf[k], 'AS'):
            k += 1
        al = flatf[k] if k < len(flatf) and isinstance(flatf[k], T) and flatf[k].k in ('id', 'qid') and not isk(flatf[k], 'WITH', 'INNER', 'LEFT', 'JOIN', 'ON', 'WHERE', 'RIGHT', 'CROSS', 'OUTER', 'FULL') else None
        if (al is not None and al.v.lower() == alias) or (al is None and parts[-1].v.lower() == alias):
            return flatf[i:j + 1]
    return None


def _delete_join(tr, items, f):
    alias = name_of(items[1:f])
    frm = items[f + 1:]
    wi = top_index(frm, 'WHERE')
    real = _find_table(frm[:wi] if wi is not None else frm, alias.v.lower())
    sql = 'DELETE FROM %s AS tds_t USING %s WHERE tds_t.ctid = %s.ctid' % (
        tr.r(real), tr.r(frm[:wi] if wi is not None else frm), tr.ident(alias))
    if wi is not None:
        sql += ' AND (%s)' % tr.r(frm[wi + 1:])
    return sql


def _merge(tr, items):
    if not isk(items[1], 'INTO'):
        items.insert(1, T('id', 'INTO', 0, 0))
    items = strip_hints(items)
    out = []
    i = 0
    inset = False
    while i < len(items):
        x = items[i]
        if isk(x, 'BY') and isk(items[i + 1], 'TARGET'):
            i += 2
            continue
        if isk(x, 'BY') and isk(items[i + 1], 'SOURCE'):
            raise SqlErr(50000, 'WHEN NOT MATCHED BY SOURCE is not supported by this stand-in')
        if isk(x, 'SET'):
            inset = True
        elif isk(x, 'WHEN'):
            inset = False
        if inset and isinstance(x, T) and x.k in ('id', 'qid') and i + 3 < len(items) and isop(items[i + 1], '.') \
                and isop(items[i + 3], '=') and (isk(items[i - 1], 'SET') or isop(items[i - 1], ',')):
            i += 2
            continue
        out.append(x)
        i += 1
    return tr.r(out)


# ---------------------------------------------------------------- DDL
def _coldef(s, tr, it, table=None):
    """one column definition -> PG text"""
    name = it[0]
    rest = it[1:]
    if isk(rest[0], 'AS') if rest else False:      # computed column
        expr = rest[1]
        typ = 'varchar'
        if table is not None:
            try:
                c = s.q('SELECT %s FROM %s LIMIT 0' % (tr.r([expr]), table))
                typ = s.q('SELECT format_type(%d, NULL)' % c.description[0].type_code, True)[0][0]
                if typ == 'text':
                    typ = 'varchar'
            except SqlErr:
                pass
        return '%s %s GENERATED ALWAYS AS (CAST(%s AS %s)) STORED' % (tr.ident(name), typ, tr.r([expr]), typ)
    j = 1
    if j < len(rest) and isinstance(rest[j], list):
        j += 1
    if isop(rest[0], '.'):        # dbo.type
        j += 2
    typ = pgtype(flat(rest[:j]))
    out = [tr.ident(name), typ]
    i = j
    while i < len(rest):
        x = rest[i]
        if isk(x, 'IDENTITY'):
            out.append('GENERATED BY DEFAULT AS IDENTITY')
            i += 2 if i + 1 < len(rest) and isinstance(rest[i + 1], list) else 1
            continue
        if isk(x, 'DEFAULT'):
            e = rest[i + 1]
            i += 2
            if isop(e, '-') or isop(e, '+'):
                e = [e, rest[i]]
                i += 1
            else:
                e = [e]
            out.append('DEFAULT (CAST(%s AS %s))' % (tr.r(e), typ))
            continue
        if isk(x, 'CONSTRAINT'):
            i += 2
            continue
        if isk(x, 'CLUSTERED', 'NONCLUSTERED', 'PERSISTED', 'ROWGUIDCOL', 'SPARSE'):
            i += 1
            continue
        if isk(x, 'COLLATE'):
            i += 2
            continue
        if isk(x, 'ON') or isk(x, 'WITH'):
            i += 2
            continue
        out.append(tr.r([x]))
        i += 1
    return ' '.join(out)


def _tconstraint(tr, it):
    out = []
    i = 0
    while i < len(it):
        x = it[i]
        if isk(x, 'CLUSTERED', 'NONCLUSTERED'):
            i += 1
            continue
        if isk(x, 'WITH') and i + 1 < len(it) and isinstance(it[i + 1], list):
            i += 2
            continue
        if isk(x, 'ON') and i + 1 < len(it) and not isinstance(it[i + 1], list) and not isk(it[i + 1], 'DELETE', 'UPDATE'):
            i += 2
            continue
        if isinstance(x, list) and isk(it[i - 1] if i else None, 'KEY', 'UNIQUE', 'CLUSTERED', 'NONCLUSTERED'):
            out.append('(' + tr.r([y for y in x if not isk(y, 'ASC', 'DESC')]) + ')')
            i += 1
            continue
        out.append(tr.r([x]))
        i += 1
    return ' '.join(out)


def _is_constraint(it):
    return isk(it[0], 'CONSTRAINT', 'PRIMARY', 'UNIQUE', 'FOREIGN', 'CHECK', 'INDEX')


def _create(s, tr, items):
    w = items[1]
    if isk(w, 'TABLE'):
        body = next(k for k, x in enumerate(items) if isinstance(x, list))
        tname = tr.r(items[2:body])
        defs = []
        for it in split_top(items[body]):
            if not it:
                continue
            defs.append(_tconstraint(tr, it) if _is_constraint(it) else _coldef(s, tr, it))
        return ['CREATE TABLE %s (%s)' % (tname, ', '.join(defs))], 'ddl'
    if isk(w, 'DATABASE'):
        name = items[2].v
        return [(create_database, s, name)], 'ddl'
    if isk(w, 'SCHEMA'):
        return [], 'ddl'
    # CREATE [UNIQUE] [NON]CLUSTERED INDEX
    out = []
    i = 0
    while i < len(items):
        x = items[i]
        if isk(x, 'CLUSTERED', 'NONCLUSTERED'):
            i += 1
            continue
        if isk(x, 'WITH') and i + 1 < len(items) and isinstance(items[i + 1], list):
            i += 2
            continue
        if isk(x, 'ON') and i + 2 == len(items) and not isinstance(items[i + 1], list):
            break        # ON [PRIMARY]
        out.append(x)
        i += 1
    return [tr.r(out)], 'ddl'


def create_database(s, name):
    if s.q('SELECT 1 FROM sys.dbs WHERE name = %s' % lit(name), True):
        raise SqlErr(1801, "Database '%s' already exists. Choose a different database name." % name)
    s.q('INSERT INTO sys.dbs(name) VALUES (%s)' % lit(name))
    s.q('CREATE SCHEMA IF NOT EXISTS %s' % s.dbschema(name))


def _alter(s, tr, items):
    w = items[1]
    if isk(w, 'DATABASE', 'AUTHORIZATION', 'LOGIN', 'USER', 'ROLE', 'SERVER'):
        return [], 'ddl'
    if not isk(w, 'TABLE'):
        raise SqlErr(50000, 'ALTER %s is not supported by this stand-in' % w.v)
    k = 3
    while k < len(items) and (isop(items[k], '.') or isop(items[k - 1], '.')):
        k += 1
    table = tr.r(items[2:k])
    act = items[k]
    rest = items[k + 1:]
    if isk(act, 'ADD'):
        out = []
        for it in split_top(rest):
            if _is_constraint(it):
                out.append('ADD ' + _tconstraint(tr, it))
            else:
                out.append('ADD COLUMN ' + _coldef(s, tr, it, table))
        return ['ALTER TABLE %s %s' % (table, ', '.join(out))], 'ddl'
    if isk(act, 'ALTER') and isk(rest[0], 'COLUMN'):
        col = rest[1]
        j = 4 if len(rest) > 3 and isinstance(rest[3], list) else 3
        typ = pgtype(flat(rest[2:j]))
        cname = tr.ident(col).strip('"').lower()
        cur = s.q("SELECT format_type(atttypid, atttypmod) FROM pg_attribute WHERE attrelid = %s::regclass AND attname = %s"
                  % (lit(table), lit(cname)), True)
        if not cur:
            raise SqlErr(4924, "ALTER TABLE ALTER COLUMN failed because column '%s' does not exist in table '%s'." % (col.v, table))
        acts = []
        if cur[0][0].replace('character varying', 'varchar').replace('timestamp(3) without time zone', 'timestamp(3)') \
                .replace('character', 'char').replace(' ', '') != typ.replace(' ', ''):
            acts.append('ALTER COLUMN %s TYPE %s USING %s::%s' % (tr.ident(col), typ, tr.ident(col), typ))
        tail = [x.u for x in rest[j:] if isinstance(x, T) and x.k == 'id']
        if tail[-2:] == ['NOT', 'NULL']:
            acts.append('ALTER COLUMN %s SET NOT NULL' % tr.ident(col))
        elif tail[-1:] == ['NULL']:
            acts.append('ALTER COLUMN %s DROP NOT NULL' % tr.ident(col))
        return (['ALTER TABLE %s %s' % (table, ', '.join(acts))] if acts else []), 'ddl'
    if isk(act, 'DROP'):
        out = []
        j = 0
        kind = 'COLUMN'
        for it in split_top(rest):
            if isk(it[0], 'COLUMN', 'CONSTRAINT'):
                kind = it[0].u
                it = it[1:]
            out.append('DROP %s %s' % (kind, tr.r(it)))
        return ['ALTER TABLE %s %s' % (table, ', '.join(out))], 'ddl'
    return [tr.r(items)], 'ddl'


def _drop(s, tr, items):
    w = items[1]
    rest = items[2:]
    ifex = False
    if isk(rest[0], 'IF') and isk(rest[1], 'EXISTS'):
        ifex = True
        rest = rest[2:]
    if isk(w, 'PROC', 'PROCEDURE'):
        return [(drop_proc, s, name_of(n).v, ifex) for n in split_top(rest)], 'ddl'
    if isk(w, 'TRIGGER'):
        return [(drop_trigger, s, name_of(n).v, ifex) for n in split_top(rest)], 'ddl'
    if isk(w, 'DATABASE'):
        return [(drop_database, s, name_of(rest).v)], 'ddl'
    if isk(w, 'INDEX'):
        on = top_index(rest, 'ON')
        name = name_of(rest[:on] if on is not None else rest)
        return ['DROP INDEX %s%s' % ('IF EXISTS ' if ifex else '', tr.ident(name))], 'ddl'
    return ['DROP %s %s%s' % (w.v.upper(), 'IF EXISTS ' if ifex else '', tr.r(rest))], 'ddl'


def drop_proc(s, name, ifex):
    c = s.q('DELETE FROM sys.procs WHERE db = %s AND name = %s' % (lit(s.db), lit(name)))
    if c.rowcount == 0 and not ifex:
        raise SqlErr(3701, "Cannot drop the procedure '%s', because it does not exist or you do not have permission." % name, 11, 5)


def drop_trigger(s, name, ifex):
    r = s.q("SELECT t.tgname, c.relname FROM pg_trigger t JOIN pg_class c ON c.oid = t.tgrelid "
            "WHERE c.relnamespace = current_schema()::regnamespace AND (t.tgname = %s OR t.tgname LIKE %s)"
            % (lit(name.lower()), lit(name.lower().replace('_', '\\_') + '\\_\\_%')), True)
    if not r and not ifex:
        raise SqlErr(3701, "Cannot drop the trigger '%s', because it does not exist or you do not have permission." % name, 11, 5)
    for tg, rel in r:
        s.q('DROP TRIGGER "%s" ON "%s"' % (tg, rel))
    s.q('DROP FUNCTION IF EXISTS "%s"()' % name.lower())


def drop_database(s, name):
    if name.lower() in ('master',):
        raise SqlErr(3708, 'Cannot drop the database \'%s\' because it is a system database.' % name)
    if not s.q('DELETE FROM sys.dbs WHERE name = %s RETURNING name' % lit(name), True):
        raise SqlErr(3701, "Cannot drop the database '%s', because it does not exist or you do not have permission." % name, 11)
    s.q('DELETE FROM sys.procs WHERE db = %s' % lit(name))
    s.q('DROP SCHEMA IF EXISTS %s CASCADE' % s.dbschema(name))


# ---------------------------------------------------------------- CREATE PROC / TRIGGER / VIEW
def create_object(s, kind, tk, verb, src):
    tr = Tr(s, {})
    j = 2 if not isk(tk[1], 'OR') else 4
    # object name
    k = j
    while k + 1 < len(tk) and isop(tk[k + 1], '.'):
        k += 2
    name = tk[k]
    for x in tk:
        s.seen_name(x.v) if x.k in ('id', 'qid') else None
    if kind == 'create_proc':
        params, body = proc_header(tk)
        Parser(body, src).block()         # syntax check now, like SQL Server
        text = src[tk[0].p:]
        exists = s.q('SELECT 1 FROM sys.procs WHERE db = %s AND name = %s' % (lit(s.db), lit(name.v)), True)
        if verb == 'CREATE' and not isk(tk[1], 'OR'):
            if exists:
                raise SqlErr(2714, "There is already an object named '%s' in the database." % name.v)
            s.q('INSERT INTO sys.procs(db, name, src) VALUES (%s, %s, %s)' % (lit(s.db), lit(name.v), lit(text)))
        else:
            s.q('DELETE FROM sys.procs WHERE db = %s AND name = %s' % (lit(s.db), lit(name.v)))
            s.q('INSERT INTO sys.procs(db, name, src) VALUES (%s, %s, %s)' % (lit(s.db), lit(name.v), lit(text)))
        return
    if kind == 'create_view':
        a = k + 1
        while not isk(tk[a], 'AS'):
            a += 1
        from tsql_ddl import translate as _t
        body = tk[a + 1:]
        sql, _ = _t(s, body, {})
        if s.q("SELECT 1 FROM pg_class WHERE relname = %s AND relnamespace = current_schema()::regnamespace"
               % lit(name.v.lower()), True):
            if verb == 'CREATE' and not isk(tk[1], 'OR'):
                raise SqlErr(2714, "There is already an object named '%s' in the database." % name.v)
            s.q('DROP VIEW %s' % tr.ident(name))
        try:
            s.q('CREATE VIEW %s AS %s' % (tr.ident(name), sql[0]))
        except SqlErr as e:
            if 'UNION' not in e.msg:
                raise
            s.harmonize = True
            try:
                s.q('CREATE VIEW %s AS %s' % (tr.ident(name), _t(s, body, {})[0][0]))
            finally:
                s.harmonize = False
        return
    if kind == 'create_trigger':
        on = k + 1
        assert isk(tk[on], 'ON')
        t = on + 1
        while t + 1 < len(tk) and isop(tk[t + 1], '.'):
            t += 2
        table = tr.ident(tk[t])
        a = t + 1
        timing = tk[a].u
        if timing == 'INSTEAD':
            raise SqlErr(50000, 'INSTEAD OF triggers are not supported by this stand-in')
        a += 1
        events = []
        while not isk(tk[a], 'AS'):
            if isk(tk[a], 'INSERT', 'UPDATE', 'DELETE'):
                events.append(tk[a].u)
            a += 1
        body = Parser(tk[a + 1:], src).block()
        fname = '"%s"' % name.v.lower()
        if s.q("SELECT 1 FROM pg_proc WHERE proname = %s AND pronamespace = current_schema()::regnamespace"
               % lit(name.v.lower()), True):
            if verb == 'CREATE':
                raise SqlErr(2714, "There is already an object named '%s' in the database." % name.v)
            drop_trigger(s, name.v, True)
        decls = []
        code = plpgsql(s, body, decls)
        s.q('CREATE FUNCTION %s() RETURNS trigger LANGUAGE plpgsql AS $tds$ DECLARE %s BEGIN '
            'IF pg_trigger_depth() > 1 THEN RETURN NULL; END IF; %s RETURN NULL; END $tds$'
            % (fname, ' '.join(decls), code))
        for ev in events:
            ref = {'INSERT': 'NEW TABLE AS inserted', 'UPDATE': 'OLD TABLE AS deleted NEW TABLE AS inserted',
                   'DELETE': 'OLD TABLE AS deleted'}[ev]
            tg = name.v.lower() if ev == events[0] else '%s__%s' % (name.v.lower(), ev.lower())
            s.q('CREATE TRIGGER "%s" AFTER %s ON %s REFERENCING %s FOR EACH STATEMENT EXECUTE FUNCTION %s()'
                % (tg, ev, table, ref, fname))
        return
    raise SqlErr(50000, 'CREATE FUNCTION is not supported by this stand-in')


def plpgsql(s, stmts, decls):
    out = []
    for st in stmts:
        k = st[0]
        if k in ('sql', 'selassign'):
            sql, kind = translate(s, st[1], None, True)
            out.extend(x + ';' for x in sql if isinstance(x, str))
        elif k == 'if':
            c = Tr(s, None, True).r(group(st[1]))
            code = 'IF %s THEN %s' % (c, plpgsql(s, [st[2]], decls))
            if st[3] is not None:
                code += ' ELSE ' + plpgsql(s, [st[3]], decls)
            out.append(code + ' END IF;')
        elif k == 'block':
            out.append(plpgsql(s, st[1], decls))
        elif k == 'declare':
            for name, typ, init in st[1]:
                decls.append('v_%s %s;' % (name[1:].lower(), pgtype(typ)))
                if init:
                    out.append('v_%s := (%s);' % (name[1:].lower(), Tr(s, None, True).r(group(init))))
        elif k == 'set':
            v = 'v_' + st[1][1:].lower()
            e = Tr(s, None, True).r(group(st[3]))
            out.append('%s := %s;' % (v, e if st[2] == '=' else '%s %s (%s)' % (v, st[2][0], e)))
        elif k == 'print':
            out.append("RAISE INFO '%%', %s;" % Tr(s, None, True).r(group(st[1])))
        elif k == 'return':
            out.append('RETURN NULL;')
        elif k in ('setopt', 'noop'):
            pass
        else:
            raise SqlErr(50000, '%s inside a trigger is not supported by this stand-in' % k)
    return ' '.join(out)
