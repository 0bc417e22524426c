#!/usr/bin/env python3
"""Stand-in for SQL Server (the import tool's databases EDOKA, EDOKA_ZV and Coldabgleich).

A small TDS 7.4 server on 127.0.0.1 for System.Data.SqlClient that hands the SQL to SQLite, one
file DIR/<Initial Catalog>.db per database. It serves what the import tool sends: PRELOGIN (no
encryption), LOGIN7 (any user), SQL batches, RPCs (sp_executesql and procedures made by CREATE
PROCEDURE), result sets, output parameters, and a TDS error when SQLite fails. T-SQL is
rewritten for SQLite: the dbo. prefix goes, SELECT TOP n becomes LIMIT n, Insert gets INTO.
A procedure body is SQL statements separated by ';'; `SELECT @var = expr ...` sets a variable.

  python3 tds_server.py DIR [PORT]             serve on 127.0.0.1:PORT (default 14330)
  python3 tds_server.py DIR --load FILE.sql..  run each file (batches split at GO lines) in
                                               DIR/<file name without .sql>.db, then exit
"""
import os, re, socketserver, sqlite3, struct, sys

COLLATION = bytes([0x09, 0x04, 0xD0, 0x00, 0x34])  # SQL_Latin1_General_CP1_CI_AS, code page 1252


def tsql(sql):
    """The T-SQL these jobs send, as SQLite reads it."""
    sql = re.sub(r'(?i)\bdbo\.', '', sql)
    sql = re.sub(r'(?i)^\s*insert\s+(?!into\b)', 'INSERT INTO ', sql)
    m = re.match(r'(?is)^\s*select\s+top\s+(\d+)\s+(.*)$', sql)
    return 'SELECT %s LIMIT %s' % (m.group(2), m.group(1)) if m else sql


def execute(db, sql, params=None):
    """Runs one statement; returns (columns or None, rows, rowcount)."""
    sql = tsql(sql)
    m = re.match(r'(?is)^\s*create\s+proc(?:edure)?\s+(\w+)\s*(.*?)\s+as\s+(.*)$', sql)
    if m:
        db.execute('CREATE TABLE IF NOT EXISTS sys_procedures (name TEXT PRIMARY KEY COLLATE NOCASE, params TEXT, body TEXT)')
        db.execute('INSERT OR REPLACE INTO sys_procedures VALUES (?, ?, ?)', m.groups())
        return None, [], 0
    cur = db.execute(sql, params or {})
    if cur.description is None:
        return None, [], cur.rowcount
    return [d[0] for d in cur.description], cur.fetchall(), None


def run_procedure(db, name, args):
    """Runs a stored procedure; returns (result sets, variables after the run)."""
    has = db.execute("SELECT 1 FROM sqlite_master WHERE name = 'sys_procedures'").fetchone()
    row = has and db.execute('SELECT params, body FROM sys_procedures WHERE name = ?', (tsql(name),)).fetchone()
    if not row:
        raise sqlite3.OperationalError("Could not find stored procedure '%s'." % name)
    var = {p: args.get(p) for p in re.findall(r'@(\w+)', row[0])}
    results = []
    for stmt in (s for s in row[1].split(';') if s.strip()):
        m = re.match(r'(?is)^\s*select\s+@(\w+)\s*=\s*(.*)$', stmt)
        if m:
            got = db.execute(tsql('SELECT ' + m.group(2)), var).fetchone()
            if got is not None:
                var[m.group(1)] = got[0]
        else:
            results.append(execute(db, stmt, var))
    return results, var


class Reader:
    def __init__(self, data, pos=0):
        self.data, self.pos = data, pos

    def take(self, n):
        self.pos += n
        return self.data[self.pos - n:self.pos]

    def u8(self):
        return self.take(1)[0]

    def u16(self):
        return struct.unpack('<H', self.take(2))[0]

    def u32(self):
        return struct.unpack('<I', self.take(4))[0]

    def text(self, nchars):
        return self.take(2 * nchars).decode('utf-16-le')

    def value(self):
        """TYPE_INFO and value of an RPC parameter: INTN, or (N)VARCHAR / (N)CHAR up to 8000 bytes."""
        t = self.u8()
        if t == 0x26:
            self.u8()
            n = self.u8()
            return int.from_bytes(self.take(n), 'little', signed=True) if n else None
        if t in (0xA7, 0xAF, 0xE7, 0xEF) and self.u16() != 0xFFFF:
            self.take(5)  # collation
            n = self.u16()
            return None if n == 0xFFFF else self.take(n).decode('utf-16-le' if t in (0xE7, 0xEF) else 'cp1252')
        raise sqlite3.OperationalError('parameter type 0x%02X is not served' % t)


def bvar(s):
    return bytes([len(s)]) + s.encode('utf-16-le')


def done(token=0xFD, status=0, count=None):
    return struct.pack('<BHHQ', token, status | (0x10 if count is not None else 0), 0xC1, count or 0)


def error(msg, number=50000):
    body = struct.pack('<iBBH', number, 1, 16, len(msg)) + msg.encode('utf-16-le') + bvar('stand-in') + bvar('') + struct.pack('<i', 1)
    return b'\xAA' + struct.pack('<H', len(body)) + body


def typed(v):
    """TYPE_INFO and row bytes of a value: INTN 4 or 8, else NVARCHAR(4000)."""
    if isinstance(v, int):
        small = -2 ** 31 <= v < 2 ** 31
        return (b'\x26\x04', b'\x04' + struct.pack('<i', v)) if small else (b'\x26\x08', b'\x08' + struct.pack('<q', v))
    raw = str(v).encode('utf-16-le')
    return b'\xE7' + struct.pack('<H', 8000) + COLLATION, struct.pack('<H', len(raw)) + raw


NULL = {b'\x26\x04': b'\x00', b'\x26\x08': b'\x00'}


def result_set(columns, rows):
    """COLMETADATA and ROW tokens; a column's type is that of its first non-null value."""
    types = []
    for i in range(len(columns)):
        sample = next((r[i] for r in rows if r[i] is not None), '')
        if isinstance(sample, int) and any(isinstance(r[i], int) and not -2 ** 31 <= r[i] < 2 ** 31 for r in rows):
            sample = 2 ** 40
        types.append(typed(sample)[0])
    out = b'\x81' + struct.pack('<H', len(columns))
    for name, t in zip(columns, types):
        out += struct.pack('<IH', 0, 0x01) + t + bvar(name)
    for r in rows:
        out += b'\xD1'
        for v, t in zip(r, types):
            if v is None:
                out += NULL.get(t, b'\xff\xff')
            else:
                out += typed(int(v) if t[0] == 0x26 else str(v))[1]
    return out


class Tds(socketserver.BaseRequestHandler):
    def message(self):
        data, typ = b'', None
        while True:
            head = self.recv(8)
            if len(head) < 8:
                return None, None
            typ, status, length = head[0], head[1], struct.unpack('>H', head[2:4])[0]
            data += self.recv(length - 8)
            if status & 1:
                return typ, data

    def recv(self, n):
        buf = b''
        while len(buf) < n:
            part = self.request.recv(n - len(buf))
            if not part:
                break
            buf += part
        return buf

    def send(self, payload, size=4096):
        chunks = [payload[i:i + size - 8] for i in range(0, len(payload), size - 8)] or [b'']
        for i, c in enumerate(chunks):
            last = i == len(chunks) - 1
            self.request.sendall(struct.pack('>BBHHBB', 4, 1 if last else 0, len(c) + 8, 0, i + 1 & 255, 0) + c)

    def handle(self):
        self.db = None
        try:
            while True:
                typ, data = self.message()
                if typ is None:
                    break
                self.send({0x12: self.prelogin, 0x10: self.login, 0x01: self.batch, 0x03: self.rpc}.get(typ, lambda d: done())(data))
        finally:
            if self.db:
                self.db.close()

    def prelogin(self, data):
        opts = [(0, bytes([11, 0, 0, 0, 0, 0])), (1, b'\x02'), (2, b'\x00'), (4, b'\x00')]  # encryption: not supported
        off, head, body = 5 * len(opts) + 1, b'', b''
        for tok, val in opts:
            head += struct.pack('>BHH', tok, off + len(body), len(val))
            body += val
        return head + b'\xFF' + body

    def login(self, data):
        off, n = struct.unpack('<HH', data[68:72])
        catalog = data[off:off + 2 * n].decode('utf-16-le') or 'master'
        path = os.path.join(self.server.dir, catalog + '.db')
        if not os.path.exists(path):
            return error("Cannot open database \"%s\" requested by the login. The login failed." % catalog, 4060) + done(status=2)
        self.db = sqlite3.connect(path, isolation_level=None, check_same_thread=False)
        env = bytes([1]) + bvar(catalog) + bvar('master')
        coll = bytes([7, 5]) + COLLATION + b'\x00'
        ack = b'\x01' + bytes([0x74, 0, 0, 4]) + bvar('SQLite stand-in') + bytes([11, 0, 0, 0])
        return (b'\xE3' + struct.pack('<H', len(env)) + env + b'\xE3' + struct.pack('<H', len(coll)) + coll
                + b'\xAD' + struct.pack('<H', len(ack)) + ack + done())

    def reply(self, results, token):
        """Result sets and DONE tokens of the statements run; the last DONE ends the batch."""
        out = b''
        for i, (cols, rows, count) in enumerate(results):
            more = 1 if token == 0xFF or i < len(results) - 1 else 0
            out += (result_set(cols, rows) + done(token, more, len(rows))) if cols else done(token, more, count)
        return out

    def batch(self, data):
        sql = data[struct.unpack('<I', data[:4])[0]:].decode('utf-16-le')  # after ALL_HEADERS
        print(sql, file=sys.stderr, flush=True)
        try:
            return self.reply([execute(self.db, sql)], 0xFD)
        except sqlite3.Error as e:
            return error(str(e)) + done(status=2)

    def rpc(self, data):
        r = Reader(data, struct.unpack('<I', data[:4])[0])  # after ALL_HEADERS
        n = r.u16()
        name = {10: 'sp_executesql'}.get(r.u16(), '?') if n == 0xFFFF else r.text(n)
        r.u16()
        params, ret = [], b''
        try:
            while r.pos < len(data):  # name, status (1: output), TYPE_INFO and value
                params.append((r.text(r.u8()).lstrip('@'), r.u8(), r.value()))
            print(name, params, file=sys.stderr, flush=True)
            if name.lower() == 'sp_executesql':  # statement, declarations, then the parameters
                results = [execute(self.db, params[0][2], {p: v for p, s, v in params[2:]})]
            else:
                results, var = run_procedure(self.db, name, {p: v for p, s, v in params})
                for i, (p, s, v) in enumerate(params):
                    if s & 1:
                        t, val = typed(var[p]) if var.get(p) is not None else (b'\x26\x04', b'\x00')
                        ret += b'\xAC' + struct.pack('<H', i) + bvar('@' + p) + b'\x01' + struct.pack('<IH', 0, 0) + t + val
            return self.reply(results, 0xFF) + b'\x79' + struct.pack('<i', 0) + ret + done(0xFE)
        except sqlite3.Error as e:
            return error(str(e)) + done(0xFE, 2)


class Server(socketserver.ThreadingTCPServer):
    allow_reuse_address = True
    daemon_threads = True


def main(argv):
    if len(argv) > 1 and argv[1] == '--load':
        os.makedirs(argv[0], exist_ok=True)
        for f in argv[2:]:
            db = sqlite3.connect(os.path.join(argv[0], os.path.basename(f)[:-4] + '.db'), isolation_level=None)
            for stmt in re.split(r'(?im)^\s*GO\s*$', open(f, encoding='utf-8').read()):
                if stmt.strip():
                    execute(db, stmt)
            db.close()
        return
    server = Server(('127.0.0.1', int(argv[1]) if len(argv) > 1 else 14330), Tds)
    server.dir = argv[0]
    print('TDS stand-in on 127.0.0.1:%d, databases in %s' % (server.server_address[1], argv[0]), flush=True)
    server.serve_forever()


if __name__ == '__main__':
    main(sys.argv[1:])
