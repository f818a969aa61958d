#!/usr/bin/env python3
"""STAND-IN for SQL Server (instance GB_MSSQL_EXPRESS), which is not to be had here: just enough of
the protocol for the setup program's connection step and GalmeTor.Core's SQL Server mode, through
Mono's SqlClient.
- UDP 127.0.0.1:1434 answers the instance query for GB_MSSQL_EXPRESS with the TCP port.
- On that port it speaks TDS: prelogin without encryption; login, checked against the sa password
  it was started with; SQL batches; sp_executesql with its parameters; rows, row counts, errors.
- The statements run for real on SQLite, one file per database name in --data; a database whose
  name has a schema file in --schema (GalmeTor.Core's) is made from it. ALTER LOGIN ... WITH
  DEFAULT_LANGUAGE = ..., which SQLite has no form for, it records in master's table logins.
  server.py --port PORT --sa-password PWD --data DIR [--schema DIR] [--udp-port 1434]"""
import argparse, datetime, os, re, socket, socketserver, sqlite3, struct, sys, threading

INSTANCE = "GB_MSSQL_EXPRESS"
COLLATION = bytes([0x09, 0x04, 0xD0, 0x00, 0x34])
DONE, DONEPROC, DONEINPROC = 0xFD, 0xFE, 0xFF
DONE_ERROR, DONE_COUNT = 0x02, 0x10


def us(text):  # US_VARCHAR: length in characters (2 bytes), UCS-2
    return struct.pack("<H", len(text)) + text.encode("utf-16-le")


def bs(text):  # B_VARCHAR: length in characters (1 byte), UCS-2
    return struct.pack("<B", len(text)) + text.encode("utf-16-le")


def done(token, status, count=0, command=0):
    return struct.pack("<BHHQ", token, status, command, count)


def error(number, message, severity=16):
    body = struct.pack("<iBB", number, 1, severity) + us(message) + bs(INSTANCE) + bs("") + struct.pack("<i", 1)
    return struct.pack("<BH", 0xAA, len(body)) + body


def envchange(kind, new, old=b""):
    body = struct.pack("<B", kind) + new + old
    return struct.pack("<BH", 0xE3, len(body)) + body


class Reader:
    def __init__(self, data):
        self.data, self.pos = data, 0

    def take(self, n):
        chunk = self.data[self.pos:self.pos + n]
        self.pos += n
        return chunk

    def unpack(self, fmt):
        return struct.unpack(fmt, self.take(struct.calcsize(fmt)))[0]

    def text(self, chars):
        return self.take(chars * 2).decode("utf-16-le")

    def skip_headers(self):  # ALL_HEADERS of TDS 7.2
        self.take(self.unpack("<I") - 4)

    def value(self):
        """One parameter of an RPC: its TYPE_INFO, then its value, as a Python value."""
        kind = self.unpack("<B")
        if kind in (0x26, 0x68, 0x6D, 0x6F, 0x6E):  # INTN, BITN, FLTN, DATETIMN, MONEYN
            self.unpack("<B")
            size = self.unpack("<B")
            raw = self.take(size)
            if size == 0:
                return None
            if kind == 0x26:
                return int.from_bytes(raw, "little", signed=True)
            if kind == 0x68:
                return raw[0] != 0
            if kind == 0x6D:
                return struct.unpack("<d" if size == 8 else "<f", raw)[0]
            if kind == 0x6F:
                days, ticks = struct.unpack("<iI", raw) if size == 8 else struct.unpack("<HH", raw)
                moment = datetime.datetime(1900, 1, 1) + datetime.timedelta(days=days, seconds=ticks / 300 if size == 8 else ticks * 60)
                return moment.strftime("%Y-%m-%d %H:%M:%S")
            return int.from_bytes(raw, "little", signed=True) / 10000
        if kind in (0xE7, 0xEF, 0xA7, 0xAF, 0xA5, 0xAD):  # (N)VARCHAR, (N)CHAR, VARBINARY, BINARY
            maxlen = self.unpack("<H")
            if kind not in (0xA5, 0xAD):
                self.take(5)
            raw = self.plp() if maxlen == 0xFFFF else self.sized()
            if raw is None or kind in (0xA5, 0xAD):
                return raw
            return raw.decode("utf-16-le" if kind in (0xE7, 0xEF) else "latin-1")
        raise ValueError("parameter type 0x%02X not served" % kind)

    def sized(self):
        size = self.unpack("<H")
        return None if size == 0xFFFF else self.take(size)

    def plp(self):
        if self.unpack("<Q") == 0xFFFFFFFFFFFFFFFF:
            return None
        chunks = []
        while True:
            size = self.unpack("<I")
            if size == 0:
                return b"".join(chunks)
            chunks.append(self.take(size))


class Server:
    def __init__(self, args):
        self.args = args
        self.lock = threading.Lock()

    def database(self, name):
        name = name or "master"
        path = os.path.join(self.args.data, name + ".sqlite")
        new = not os.path.exists(path)
        db = sqlite3.connect(path, isolation_level=None, check_same_thread=False)
        schema = os.path.join(self.args.schema or "", name + ".sql")
        if new and self.args.schema and os.path.exists(schema):
            with open(schema) as f:
                db.executescript(f.read())
        if name == "master":
            db.execute("CREATE TABLE IF NOT EXISTS logins (name TEXT PRIMARY KEY, default_language TEXT)")
        return db

    def run(self, db, sql, params):
        """Runs one statement; gives its result set (or b""), its row count and its command."""
        login = re.match(r"\s*ALTER\s+LOGIN\s+\[?(\w+)\]?\s+WITH\s+DEFAULT_LANGUAGE\s*=\s*\[?(\w+)\]?\s*;?\s*$", sql, re.I)
        if login:
            master = self.database("master")
            master.execute("INSERT OR REPLACE INTO logins (name, default_language) VALUES (?, ?)", login.groups())
            master.close()
            return b"", 0, 0
        with self.lock:
            cursor = db.execute(sql, params)
            rows = cursor.fetchall()
        if cursor.description is None:
            return b"", max(cursor.rowcount, 0), 0
        return result_set([c[0] for c in cursor.description], rows), len(rows), 0xC1


def column_type(values):
    kinds = {type(v) for v in values if v is not None}
    if kinds and kinds <= {int}:
        return b"\x26\x08"
    if kinds and kinds <= {int, float}:
        return b"\x6D\x08"
    if kinds == {bytes}:
        return b"\xA5\x40\x1F"
    return b"\xE7\x40\x1F" + COLLATION


def cell(kind, value):
    if kind[0] == 0x26:
        return b"\x00" if value is None else b"\x08" + struct.pack("<q", value)
    if kind[0] == 0x6D:
        return b"\x00" if value is None else b"\x08" + struct.pack("<d", float(value))
    if value is None:
        return b"\xFF\xFF"
    raw = value if isinstance(value, bytes) else str(value).encode("utf-16-le")
    return struct.pack("<H", len(raw)) + raw


def result_set(names, rows):
    kinds = [column_type([row[i] for row in rows]) for i in range(len(names))]
    out = struct.pack("<BH", 0x81, len(names))
    for name, kind in zip(names, kinds):
        out += struct.pack("<IH", 0, 0x0009) + kind + bs(name)
    for row in rows:
        out += b"\xD1" + b"".join(cell(kind, value) for kind, value in zip(kinds, row))
    return out


class Connection(socketserver.BaseRequestHandler):
    def packet(self):
        """One whole TDS message: its type and its data."""
        data, kind = b"", None
        while True:
            header = self.receive(8)
            if not header:
                return None, None
            kind, status, length = struct.unpack(">BBH", header[:4])
            data += self.receive(length - 8)
            if status & 0x01:
                return kind, data

    def receive(self, n):
        data = b""
        while len(data) < n:
            chunk = self.request.recv(n - len(data))
            if not chunk:
                return b""
            data += chunk
        return data

    def send(self, payload, kind=0x04):
        size = 4088
        chunks = [payload[i:i + size] for i in range(0, len(payload), size)] or [b""]
        for i, chunk in enumerate(chunks):
            last = i == len(chunks) - 1
            self.request.sendall(struct.pack(">BBHHBB", kind, 1 if last else 0, len(chunk) + 8, 0, (i + 1) % 256, 0) + chunk)

    def handle(self):
        server, db = self.server.owner, None
        while True:
            kind, data = self.packet()
            if kind is None:
                break
            try:
                if kind == 0x12:  # PRELOGIN: version, no encryption, no MARS
                    options = [(0, struct.pack(">IH", 0x0A320640, 0)), (1, b"\x02"), (2, b"\x00"), (3, b""), (4, b"\x00")]
                    offset, head, body = 5 * len(options) + 1, b"", b""
                    for token, value in options:
                        head += struct.pack(">BHH", token, offset + len(body), len(value))
                        body += value
                    self.send(head + b"\xFF" + body)
                elif kind == 0x10:  # LOGIN7
                    login = self.login(data)
                    if login is None:
                        self.send(error(18456, "Login failed for user 'sa'.", 14) + done(DONE, DONE_ERROR))
                        break
                    db = server.database(login)
                    ack = struct.pack("<B", 1) + bytes([0x73, 0x0B, 0x00, 0x03]) + bs("Microsoft SQL Server") + bytes([10, 50, 0x06, 0x40])
                    self.send(envchange(1, bs(login), bs("master")) + envchange(7, bytes([5]) + COLLATION, b"\x00")
                              + envchange(4, bs("4096"), bs("4096")) + struct.pack("<BH", 0xAD, len(ack)) + ack + done(DONE, 0))
                elif kind == 0x01:  # SQL batch
                    reader = Reader(data)
                    reader.skip_headers()
                    self.send(self.execute(server, db, reader.text((len(data) - reader.pos) // 2), {}, DONE))
                elif kind == 0x03:  # RPC: sp_executesql
                    reader = Reader(data)
                    reader.skip_headers()
                    if reader.unpack("<H") != 0xFFFF or reader.unpack("<H") != 10:
                        raise ValueError("only sp_executesql is served")
                    reader.unpack("<H")
                    values = []
                    while reader.pos < len(data):
                        name = reader.text(reader.unpack("<B"))
                        reader.unpack("<B")
                        values.append((name, reader.value()))
                    params = {name.lstrip("@"): value for name, value in values[2:]}
                    out = self.execute(server, db, values[0][1], params, DONEINPROC)
                    self.send(out + struct.pack("<Bi", 0x79, 0) + done(DONEPROC, 0))
                elif kind == 0x06:  # attention
                    self.send(done(DONE, 0x20))
            except Exception as e:  # the protocol went wrong: tell the client
                self.send(error(50000, str(e)) + done(DONE, DONE_ERROR))

    def execute(self, server, db, sql, params, token):
        sys.stdout.write("SQL %s %r\n" % (sql, params))
        sys.stdout.flush()
        try:
            rows, count, command = server.run(db, sql, params)
        except sqlite3.Error as e:
            return error(102, str(e)) + done(token, DONE_ERROR)
        return rows + done(token, DONE_COUNT, count, command)

    def login(self, data):
        """The database asked for, or None when the login is not sa with the right password."""
        def field(at):
            offset, chars = struct.unpack("<HH", data[at:at + 4])
            return data[offset:offset + chars * 2]
        user = field(40).decode("utf-16-le")
        password = bytes((((b << 4) & 0xF0) | (b >> 4)) for b in (x ^ 0xA5 for x in field(44))).decode("utf-16-le")
        if user.lower() != "sa" or password != self.server.owner.args.sa_password:
            return None
        return field(68).decode("utf-16-le") or "master"


def browser(port, udp_port):
    udp = socket.socket(socket.AF_INET, socket.SOCK_DGRAM)
    udp.bind(("127.0.0.1", udp_port))
    answer = ("ServerName;%s;InstanceName;%s;IsClustered;No;Version;10.50.1600.1;tcp;%d;;" % (socket.gethostname(), INSTANCE, port)).encode("ascii")
    while True:
        request, client = udp.recvfrom(1024)
        if request[:1] in (b"\x03", b"\x04") and request[1:].rstrip(b"\x00").decode("ascii", "replace").upper() in ("", INSTANCE):
            udp.sendto(b"\x05" + struct.pack("<H", len(answer)) + answer, client)


def main():
    parser = argparse.ArgumentParser()
    parser.add_argument("--port", type=int, required=True)
    parser.add_argument("--udp-port", type=int, default=1434)
    parser.add_argument("--sa-password", required=True)
    parser.add_argument("--data", required=True)
    parser.add_argument("--schema")
    args = parser.parse_args()
    os.makedirs(args.data, exist_ok=True)
    socketserver.ThreadingTCPServer.allow_reuse_address = True
    tcp = socketserver.ThreadingTCPServer(("127.0.0.1", args.port), Connection)
    tcp.daemon_threads = True
    tcp.owner = Server(args)
    threading.Thread(target=browser, args=(args.port, args.udp_port), daemon=True).start()
    print("listening on 127.0.0.1:%d, instance %s on UDP %d" % (args.port, INSTANCE, args.udp_port), flush=True)
    tcp.serve_forever()


if __name__ == "__main__":
    main()
