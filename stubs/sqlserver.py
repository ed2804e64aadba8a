# Stand-in for SQL Server: runs each TDS batch sent to localhost:1433 in one SQLite database.
import datetime, socketserver, sqlite3, struct

database = sqlite3.connect(':memory:', check_same_thread=False, isolation_level=None)
database.create_function('GETDATE', 0, lambda: datetime.datetime.now().isoformat(' ', 'milliseconds'))

def text(value, count_format='B', count_unit=2):
    data = value.encode('utf-16-le')
    return struct.pack('<' + count_format, len(data) // count_unit) + data

def done(status, count):
    return struct.pack('<BHHQ', 0xFD, status, 0, max(count, 0))

def answer(kind, message):
    if kind == 0x12:  # pre-login: no encryption
        return bytes.fromhex('00000b0006 0100110001 ff 090000000000 02')
    if kind == 0x10:  # login: LOGINACK, TDS 7.4
        return bytes.fromhex('ad0a00 01 74000004 00 00000000') + done(0, 0)
    try:
        cursor = database.execute(message[int.from_bytes(message[:4], 'little'):].decode('utf-16-le'))
        rows = cursor.fetchall()
    except sqlite3.Error as error:
        body = struct.pack('<iBB', 50000, 1, 16) + text(str(error), 'H') + bytes(6)
        return struct.pack('<BH', 0xAA, len(body)) + body + done(2, 0)
    if not cursor.description:
        return done(0x10, cursor.rowcount)
    reply = struct.pack('<BH', 0x81, len(cursor.description))
    for column in cursor.description:
        reply += bytes.fromhex('00000000 0100 e7 401f 0904d00034') + text(column[0])
    for row in rows:
        reply += b'\xD1' + b''.join(b'\xFF\xFF' if value is None else text(str(value), 'H', 1) for value in row)
    return reply + done(0x10, len(rows))

class Connection(socketserver.StreamRequestHandler):
    def handle(self):
        message = b''
        while header := self.rfile.read(8):
            kind, status, length = struct.unpack('>BBH4x', header)
            message += self.rfile.read(length - 8)
            if status & 1:
                reply = answer(kind, message)
                self.wfile.write(struct.pack('>BBH4x', 4, 1, len(reply) + 8) + reply)
                message = b''

socketserver.ThreadingTCPServer(('localhost', 1433), Connection).serve_forever()
