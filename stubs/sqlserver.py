#!/usr/bin/env python3
"""Stand-in for SQL Server, for tests and examples: not a real server.

Speaks enough TDS 7.4 over TCP for System.Data.SqlClient: PRELOGIN (no encryption), LOGIN7 (any
SQL login), SQL batches and sp_executesql calls with nvarchar, bit and int parameters. Each
statement runs on SQLite; a column declared bit goes back as a bit, other values as bigint, float,
nvarchar or varbinary.

Usage: python3 stubs/sqlserver.py PORT DATABASE [SQLFILE ...]
DATABASE is a SQLite file or :memory:; the T-SQL files run at start. Listens on 127.0.0.1:PORT.
"""
import re
import socketserver
import sqlite3
import struct
import sys
import threading

PRELOGIN, LOGIN7, BATCH, RPC, ATTENTION, REPLY = 0x12, 0x10, 0x01, 0x03, 0x06, 0x04
DONE, DONEPROC, DONEINPROC = 0xFD, 0xFE, 0xFF
DONE_ERROR, DONE_COUNT, DONE_ATTENTION = 0x02, 0x10, 0x20
SP_EXECUTESQL = 10
COLLATION = bytes.fromhex("0904d00034")  # Latin1, case-insensitive
NVARCHAR, BITN, INTN, FLTN, VARBINARY = 0xE7, 0x68, 0x26, 0x6D, 0xA5

sqlite3.register_converter("bit", lambda value: bool(int(value)))
database = None
lock = threading.Lock()


def b_varchar(text):
    return bytes([len(text)]) + text.encode("utf-16-le")


def us_varchar(text):
    return struct.pack("<H", len(text)) + text.encode("utf-16-le")


def token(kind, body):
    return bytes([kind]) + struct.pack("<H", len(body)) + body


def done(kind=DONE, status=0, count=0, command=0):
    return struct.pack("<BHHQ", kind, status, command, count)


def error(message):
    body = struct.pack("<iBB", 50000, 1, 16) + us_varchar(message) + b_varchar("sqlserver.py")
    return token(0xAA, body + b_varchar("") + struct.pack("<i", 1))


def login_reply():
    database_change = token(0xE3, b"\x01" + b_varchar("master") + b_varchar("master"))
    collation_change = token(0xE3, b"\x07\x05" + COLLATION + b"\x00")
    ack = token(0xAD, b"\x01\x74\x00\x00\x04" + b_varchar("sqlserver.py") + b"\x01\x00\x00\x00")
    return database_change + collation_change + ack + done()


def prelogin_reply():
    options = [(0, b"\x0f\x00\x00\x00\x00\x00"), (1, b"\x02"), (2, b"\x00"), (4, b"\x00")]
    offset = len(options) * 5 + 1
    head, data = b"", b""
    for option, value in options:
        head += struct.pack(">BHH", option, offset + len(data), len(value))
        data += value
    return head + b"\xff" + data


class Reader:
    """Reads the values of an RPC request in order."""

    def __init__(self, data, position):
        self.data, self.position = data, position

    def take(self, size):
        self.position += size
        return self.data[self.position - size:self.position]

    def unpack(self, form):
        return struct.unpack(form, self.take(struct.calcsize(form)))[0]

    def text(self, length):
        return self.take(length * 2).decode("utf-16-le")

    def value(self):
        kind = self.unpack("<B")
        if kind == NVARCHAR:
            size = self.unpack("<H")
            self.take(5)
            if size != 0xFFFF:
                length = self.unpack("<H")
                return None if length == 0xFFFF else self.take(length).decode("utf-16-le")
            if self.unpack("<Q") == 0xFFFFFFFFFFFFFFFF:
                return None
            chunks = b""
            while True:
                length = self.unpack("<I")
                if length == 0:
                    return chunks.decode("utf-16-le")
                chunks += self.take(length)
        if kind in (BITN, INTN):
            self.take(1)
            raw = self.take(self.unpack("<B"))
            if not raw:
                return None
            return bool(raw[0]) if kind == BITN else int.from_bytes(raw, "little", signed=True)
        raise ValueError("parameter type 0x%02X is not supported" % kind)


def batch_text(data):
    return data[struct.unpack("<I", data[:4])[0]:].decode("utf-16-le")


def rpc_call(data):
    """The statement and the named parameters of an sp_executesql call."""
    reader = Reader(data, struct.unpack("<I", data[:4])[0])
    name_length = reader.unpack("<H")
    procedure = reader.unpack("<H") if name_length == 0xFFFF else reader.text(name_length)
    if procedure not in (SP_EXECUTESQL, "sp_executesql"):
        raise ValueError("only sp_executesql is supported")
    reader.take(2)
    values = []
    while reader.position < len(data):
        name = reader.text(reader.unpack("<B"))
        reader.take(1)
        values.append((name, reader.value()))
    return values[0][1], {name.lstrip("@"): value for name, value in values[2:]}


def column_kind(values):
    kinds = {type(value) for value in values if value is not None}
    if len(kinds) != 1:
        return NVARCHAR
    return {bool: BITN, int: INTN, float: FLTN, bytes: VARBINARY}.get(kinds.pop(), NVARCHAR)


def column(name, kind):
    if kind == NVARCHAR:
        info = struct.pack("<BH", kind, 8000) + COLLATION
    elif kind == VARBINARY:
        info = struct.pack("<BH", kind, 8000)
    else:
        info = bytes([kind, 1 if kind == BITN else 8])
    return struct.pack("<IH", 0, 1) + info + b_varchar(name)


def cell(kind, value):
    if kind in (NVARCHAR, VARBINARY):
        if value is None:
            return b"\xff\xff"
        raw = value if kind == VARBINARY else str(value).encode("utf-16-le")
        return struct.pack("<H", len(raw)) + raw
    if value is None:
        return b"\x00"
    if kind == BITN:
        return b"\x01" + bytes([value])
    return b"\x08" + struct.pack("<q" if kind == INTN else "<d", value)


def results(names, rows):
    kinds = [column_kind(values) for values in zip(*rows)] if rows else [NVARCHAR] * len(names)
    reply = b"\x81" + struct.pack("<H", len(names))
    reply += b"".join(column(name, kind) for name, kind in zip(names, kinds))
    for row in rows:
        reply += b"\xd1" + b"".join(cell(kind, value) for kind, value in zip(kinds, row))
    return reply


def execute(sql, parameters, procedure):
    """Runs one statement and gives its reply tokens; an RPC call ends in DONEPROC."""
    final = DONEPROC if procedure else DONE
    try:
        sql = re.sub(r"(?<![\w'])N'", "'", sql)
        with lock:
            cursor = database.execute(sql, parameters)
            rows = cursor.fetchall()
        names = [description[0] for description in cursor.description or []]
    except (sqlite3.Error, ValueError) as failure:
        return error(str(failure)) + done(final, DONE_ERROR)
    reply, count, command = b"", cursor.rowcount, 0
    if names:
        reply, count, command = results(names, rows), len(rows), 0xC1
    if procedure:
        return reply + done(DONEINPROC, DONE_COUNT, count, command) + b"\x79\x00\x00\x00\x00" + done(DONEPROC)
    return reply + done(DONE, DONE_COUNT, count, command)


class Connection(socketserver.BaseRequestHandler):
    def receive(self):
        """One message, which may span several packets; None when the client has gone."""
        message, kind = b"", None
        while True:
            header = self.receive_exactly(8)
            if header is None:
                return None, None
            kind, status, length = struct.unpack(">BBH", header[:4])
            body = self.receive_exactly(length - 8)
            if body is None:
                return None, None
            message += body
            if status & 0x01:
                return kind, message

    def receive_exactly(self, size):
        data = b""
        while len(data) < size:
            chunk = self.request.recv(size - len(data))
            if not chunk:
                return None
            data += chunk
        return data

    def send(self, payload):
        size = 4088
        for start in range(0, max(len(payload), 1), size):
            part = payload[start:start + size]
            last = start + size >= len(payload)
            self.request.sendall(struct.pack(">BBHHBB", REPLY, 1 if last else 0, len(part) + 8, 0, 1, 0) + part)

    def handle(self):
        while True:
            kind, message = self.receive()
            if kind == PRELOGIN:
                self.send(prelogin_reply())
            elif kind == LOGIN7:
                self.send(login_reply())
            elif kind == BATCH:
                self.send(execute(batch_text(message), {}, False))
            elif kind == RPC:
                try:
                    sql, parameters = rpc_call(message)
                except ValueError as failure:
                    self.send(error(str(failure)) + done(DONEPROC, DONE_ERROR))
                    continue
                self.send(execute(sql, parameters, True))
            elif kind == ATTENTION:
                self.send(done(DONE, DONE_ATTENTION))
            else:
                return


class Server(socketserver.ThreadingTCPServer):
    allow_reuse_address = True
    daemon_threads = True


def main():
    global database
    port, path = int(sys.argv[1]), sys.argv[2]
    database = sqlite3.connect(path, detect_types=sqlite3.PARSE_DECLTYPES,
                               isolation_level=None, check_same_thread=False)
    for script in sys.argv[3:]:
        with open(script, encoding="utf-8-sig") as file:
            database.executescript(re.sub(r"(?<![\w'])N'", "'", file.read()))
    with Server(("127.0.0.1", port), Connection) as server:
        print("listening on 127.0.0.1:%d" % port, flush=True)
        server.serve_forever()


if __name__ == "__main__":
    main()
