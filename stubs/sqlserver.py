#!/usr/bin/python3
"""Stand-in for the branch's SQL Server, for runs and tests on this machine only.

It speaks as much TDS 7.4 (MS-TDS) as the project's SqlClient calls need, with MARS session
multiplexing (MC-SMP), and hands the SQL to SQLite, which keeps the data in one file.
No encryption, any login. The few T-SQL forms the project sends and SQLite lacks are translated:
getdate(), isnull(a, b), convert(datetime, 'd/m/yyyy hh:mm:ss', 103) and DELETE without FROM.

    sqlserver.py [--port 1433] [--db FILE] [--schema FILE] [--data FILE]
"""
import argparse, os, re, socketserver, sqlite3, struct

ENCODING = 'utf-16-le'
COLLATION = bytes([0x09, 0x04, 0xD0, 0x00, 0x34])  # Latin1_General, case-insensitive
DONE_MORE, DONE_ERROR, DONE_COUNT, DONE_ATTN = 0x01, 0x02, 0x10, 0x20


def b_varchar(text):
    return bytes([len(text)]) + text.encode(ENCODING)


def us_varchar(text):
    return struct.pack('<H', len(text)) + text.encode(ENCODING)


def envchange(kind, new, old):
    body = bytes([kind]) + new + old
    return b'\xE3' + struct.pack('<H', len(body)) + body


def done(token, status, count=0, cmd=0xC1):
    return bytes([token]) + struct.pack('<HHQ', status, cmd, count)


def error(text, number=50000):
    body = struct.pack('<iBB', number, 1, 16) + us_varchar(text) + b_varchar('sqlserver.py') + b_varchar('') + struct.pack('<i', 1)
    return b'\xAA' + struct.pack('<H', len(body)) + body


def translate(sql):
    """The T-SQL forms that the project sends, in SQLite's words."""
    def fecha(m):
        d, mo, y, h, mi, s = (int(g or 0) for g in m.groups())
        return "'%04d-%02d-%02d %02d:%02d:%02d'" % (y, mo, d, h, mi, s)
    sql = re.sub(r"convert\s*\(\s*datetime\s*,\s*'(\d{1,2})/(\d{1,2})/(\d{4})(?:\s+(\d{1,2}):(\d{2}):(\d{2}))?'\s*,\s*103\s*\)", fecha, sql, flags=re.I)
    sql = re.sub(r'\bgetdate\s*\(\s*\)', "datetime('now','localtime')", sql, flags=re.I)
    sql = re.sub(r'\bisnull\s*\(', 'ifnull(', sql, flags=re.I)
    return re.sub(r'^\s*delete\s+(?!from\b)', 'delete from ', sql, flags=re.I)


def column_type(values):
    """TYPE_INFO and a row-value writer for a column, chosen from the values it holds."""
    present = [v for v in values if v is not None]
    if present and all(isinstance(v, int) for v in present):
        size = 4 if all(-2**31 <= v < 2**31 for v in present) else 8
        return bytes([0x26, size]), lambda v: b'\x00' if v is None else bytes([size]) + v.to_bytes(size, 'little', signed=True)
    if present and all(isinstance(v, (int, float)) for v in present):
        return b'\x6D\x08', lambda v: b'\x00' if v is None else b'\x08' + struct.pack('<d', v)
    def nvarchar(v):
        if v is None:
            return b'\xFF\xFF'
        data = str(v).encode(ENCODING)[:8000]
        return struct.pack('<H', len(data)) + data
    return b'\xE7' + struct.pack('<H', 8000) + COLLATION, nvarchar


class Reader:
    def __init__(self, data):
        self.data, self.pos = data, 0

    def take(self, n):
        self.pos += n
        return self.data[self.pos - n:self.pos]

    def unpack(self, fmt):
        return struct.unpack(fmt, self.take(struct.calcsize(fmt)))

    def text(self, chars):
        return self.take(chars * 2).decode(ENCODING)

    def skip_all_headers(self):
        self.take(self.unpack('<I')[0] - 4)

    def parameter(self):
        """One RPC parameter: (name, value)."""
        name = self.text(self.unpack('<B')[0])
        self.take(1)                                  # status flags
        kind = self.unpack('<B')[0]
        if kind in (0x26, 0x68, 0x6D):                 # INTN, BITN, FLTN
            self.take(1)
            size = self.unpack('<B')[0]
            raw = self.take(size)
            if not size:
                return name, None
            if kind == 0x6D:
                return name, struct.unpack('<d' if size == 8 else '<f', raw)[0]
            return name, int.from_bytes(raw, 'little', signed=True)
        if kind in (0xE7, 0xA7, 0xEF, 0xAF):           # NVARCHAR, VARCHAR, NCHAR, CHAR
            maxlen = self.unpack('<H')[0]
            self.take(5)
            wide = kind in (0xE7, 0xEF)
            if maxlen == 0xFFFF:                          # PLP: total length, chunks, zero terminator
                if self.unpack('<Q')[0] == 0xFFFFFFFFFFFFFFFF:
                    return name, None
                raw = b''
                while True:
                    chunk = self.unpack('<I')[0]
                    if not chunk:
                        break
                    raw += self.take(chunk)
            else:
                size = self.unpack('<H')[0]
                if size == 0xFFFF:
                    return name, None
                raw = self.take(size)
            return name, raw.decode(ENCODING if wide else 'latin-1')
        raise ValueError('parameter type 0x%02X is not supported' % kind)


class Connection(socketserver.BaseRequestHandler):
    """One client connection: TDS packets, bare or inside SMP sessions."""

    def setup(self):
        self.db = sqlite3.connect(self.server.db_file, timeout=30, isolation_level=None, check_same_thread=False)
        self.packet_size = 4096
        self.buffer = b''
        self.sessions = {}        # SMP session id -> state
        self.bare = {'message': b''}
        self.transaction = 0

    def handle(self):
        try:
            while True:
                head = self.read(1)
                if head == b'\x53':
                    self.smp(head + self.read(15))
                else:
                    head += self.read(7)
                    self.packet(self.bare, head + self.read(struct.unpack('>H', head[2:4])[0] - 8))
        except (ConnectionError, EOFError):
            pass
        finally:
            self.db.close()

    def read(self, n):
        while len(self.buffer) < n:
            data = self.request.recv(65536)
            if not data:
                raise EOFError
            self.buffer += data
        out, self.buffer = self.buffer[:n], self.buffer[n:]
        return out

    # --- MC-SMP -------------------------------------------------------------------------
    def smp(self, header):
        _, flags, sid, length, seq, window = struct.unpack('<BBHIII', header)
        payload = self.read(length - 16)
        if flags & 0x01:                                   # SYN
            self.sessions[sid] = {'message': b'', 'sid': sid, 'sent': 0, 'window': window, 'received': 0, 'queue': []}
            return
        session = self.sessions.get(sid)
        if session is None:
            return
        if flags & 0x04:                                   # FIN
            del self.sessions[sid]
            return
        session['window'] = window
        if flags & 0x08:                                   # DATA
            session['received'] = seq
            self.send_smp(session, 0x02)                   # ACK: opens the client's window
            self.packet(session, payload)
        self.flush(session)

    def send_smp(self, session, flags, payload=b''):
        self.request.sendall(struct.pack('<BBHIII', 0x53, flags, session['sid'], 16 + len(payload), session['sent'], session['received'] + 4) + payload)

    def flush(self, session):
        while session['queue'] and session['sent'] < session['window']:
            session['sent'] += 1
            self.send_smp(session, 0x08, session['queue'].pop(0))

    # --- TDS ----------------------------------------------------------------------------
    def packet(self, session, packet):
        kind, status = packet[0], packet[1]
        if kind == 6:                                      # attention
            session['message'] = b''
            return self.reply(session, done(0xFD, DONE_ATTN))
        session['message'] += packet[8:]
        if status & 0x01:
            message, session['message'] = session['message'], b''
            self.reply(session, self.answer(kind, Reader(message)))

    def reply(self, session, tokens, kind=4):
        size = self.packet_size - 8
        chunks = [tokens[i:i + size] for i in range(0, len(tokens), size)] or [b'']
        packets = [struct.pack('>BBHHBB', kind, 1 if i == len(chunks) - 1 else 0, len(c) + 8, 0, (i + 1) % 256, 0) + c for i, c in enumerate(chunks)]
        if session is self.bare:
            self.request.sendall(b''.join(packets))
        else:
            session['queue'].extend(packets)
            self.flush(session)

    def answer(self, kind, r):
        if kind == 0x12:
            return self.prelogin(r)
        if kind == 0x10:
            return self.login(r)
        try:
            if kind == 0x01:
                r.skip_all_headers()
                return self.execute(r.text((len(r.data) - r.pos) // 2), {}, 0xFD)
            if kind == 0x03:
                return self.rpc(r)
            if kind == 0x0E:
                return self.transaction_request(r)
            raise ValueError('TDS message type %d is not supported' % kind)
        except (sqlite3.Error, ValueError) as e:
            return error(str(e)) + done(0xFD, DONE_ERROR)

    def prelogin(self, r):
        options, pos = {}, 0
        while r.data[pos] != 0xFF:
            token, offset, length = struct.unpack('>BHH', r.data[pos:pos + 5])
            options[token] = r.data[offset:offset + length]
            pos += 5
        mars = options.get(4, b'\x00')[:1] or b'\x00'
        values = [(0, bytes([11, 0, 0, 0, 0, 0])), (1, b'\x02'), (2, b'\x00'), (3, b''), (4, mars)]
        offset, heads, body = 5 * len(values) + 1, b'', b''
        for token, value in values:
            heads += struct.pack('>BHH', token, offset + len(body), len(value))
            body += value
        return heads + b'\xFF' + body

    def login(self, r):
        self.packet_size = struct.unpack('<I', r.data[8:12])[0] or 4096
        ack_body = b'\x01' + bytes([0x74, 0x00, 0x00, 0x04]) + b_varchar('sqlserver.py') + bytes([11, 0, 0, 0])
        return (envchange(1, b_varchar('Risc'), b_varchar('master'))
                + envchange(7, bytes([5]) + COLLATION, b'\x00')
                + envchange(4, b_varchar(str(self.packet_size)), b_varchar('4096'))
                + b'\xAD' + struct.pack('<H', len(ack_body)) + ack_body
                + done(0xFD, 0, cmd=0))

    def rpc(self, r):
        r.skip_all_headers()
        name_length = r.unpack('<H')[0]
        procedure = r.unpack('<H')[0] if name_length == 0xFFFF else r.text(name_length)
        r.take(2)                                          # option flags
        if procedure not in (10, 'sp_executesql'):
            raise ValueError('only sp_executesql is supported')
        parameters = []
        while r.pos < len(r.data):
            parameters.append(r.parameter())
        statement = parameters[0][1]
        values = {name.lstrip('@'): value for name, value in parameters[2:]}
        return self.execute(statement, values, 0xFF) + b'\x79' + struct.pack('<i', 0) + done(0xFE, 0, cmd=0xE0)

    def execute(self, sql, values, token):
        cursor = self.db.execute(translate(sql), values)
        if cursor.description is None:
            count = cursor.rowcount if cursor.rowcount >= 0 else 0
            return done(token, DONE_COUNT, count, 0xC3)
        rows = cursor.fetchall()
        columns = [column_type([row[i] for row in rows]) for i in range(len(cursor.description))]
        out = b'\x81' + struct.pack('<H', len(columns))
        for (info, _), column in zip(columns, cursor.description):
            out += struct.pack('<IH', 0, 0x0001) + info + b_varchar(column[0])
        for row in rows:
            out += b'\xD1' + b''.join(write(v) for (_, write), v in zip(columns, row))
        return out + done(token, DONE_COUNT, len(rows))

    def transaction_request(self, r):
        r.skip_all_headers()
        request = r.unpack('<H')[0]
        descriptor = struct.pack('<Q', self.transaction)
        if request == 5:                                   # TM_BEGIN_XACT
            self.db.execute('begin')
            self.server.transactions += 1
            self.transaction = self.server.transactions
            change = envchange(8, b'\x08' + struct.pack('<Q', self.transaction), b'\x00')
        elif request in (7, 8):                            # TM_COMMIT_XACT, TM_ROLLBACK_XACT
            if self.db.in_transaction:
                self.db.execute('commit' if request == 7 else 'rollback')
            self.transaction = 0
            change = envchange(9 if request == 7 else 10, b'\x00', b'\x08' + descriptor)
        else:
            raise ValueError('transaction request %d is not supported' % request)
        return change + done(0xFD, 0, cmd=0)


class Server(socketserver.ThreadingTCPServer):
    daemon_threads = True
    allow_reuse_address = True
    transactions = 0


def main():
    here = os.path.dirname(os.path.abspath(__file__))
    parser = argparse.ArgumentParser()
    parser.add_argument('--host', default='127.0.0.1')
    parser.add_argument('--port', type=int, default=1433)
    parser.add_argument('--db', default=os.path.join(here, 'data', 'Risc.sqlite'))
    parser.add_argument('--schema', default=os.path.join(here, '..', '001_DTWeldevanSucursal', 'sql', 'Risc.sql'))
    parser.add_argument('--data', default=os.path.join(here, 'sqlserver-datos.sql'))
    args = parser.parse_args()
    if not os.path.exists(args.db):
        os.makedirs(os.path.dirname(args.db), exist_ok=True)
        with sqlite3.connect(args.db) as db:
            for script in (args.schema, args.data):
                with open(script, encoding='utf-8') as f:
                    db.executescript(f.read())
    server = Server((args.host, args.port), Connection)
    server.db_file = args.db
    server.serve_forever()


if __name__ == '__main__':
    main()
