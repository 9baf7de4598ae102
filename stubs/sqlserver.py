#!/usr/bin/env python3
"""Stand-in for SQL Server, not the real product: a small TDS server for Mono's
System.Data.SqlClient, plus the SQL Server Browser answer on UDP 1434 so that the server can be
listed and found by its instance name. Each database is an SQLite file (its .mdf; the .ldf is kept
beside it); the catalog of databases and their files lives in DATA/catalog.json. It runs the
statements that the SMO stand-in sends (attach, detach, drop, backup, restore, kill, catalog
queries); any other statement goes to the session's database in SQLite as it is.
Paths are taken Windows-style, as SQL Server takes them: \\tmp\\x\\Ventas.mdf is /tmp/x/Ventas.mdf."""
import argparse, itertools, json, os, re, signal, socket, socketserver, sqlite3, struct, threading, zipfile

COLLATION = b"\x09\x04\xd0\x00\x34"
LOCK = threading.RLock()
SESSIONS = {}
SPIDS = itertools.count(51)


class I2(int):
    """A smallint column's value."""


class I4(int):
    """An int column's value."""


sqlite3.register_converter("SMALLINT", lambda b: I2(int(b)))
sqlite3.register_converter("INT", lambda b: I4(int(b)))
sqlite3.register_converter("INTEGER", lambda b: I4(int(b)))


class SqlError(Exception):
    def __init__(self, number, message, severity=16):
        super().__init__(message)
        self.number, self.severity = number, severity


def local(path):
    """This machine's path for a path as SQL Server takes it."""
    path = path.replace("\\", "/")
    return path[2:] if re.match(r"[A-Za-z]:", path) else path


class Catalog:
    """Databases by name, each a list of [logical name, physical path, type (0 data, 1 log)]."""

    def __init__(self, folder):
        self.path = os.path.join(folder, "catalog.json")
        self.dbs = json.load(open(self.path)) if os.path.exists(self.path) else {}
        self.dbs.setdefault("master", [["master", os.path.join(folder, "master.mdf"), 0],
                                       ["mastlog", os.path.join(folder, "mastlog.ldf"), 1]])
        for _, physical, _ in self.dbs["master"]:
            open(physical, "a").close()
        self.save()

    def save(self):
        with open(self.path, "w") as f:
            json.dump(self.dbs, f, indent=1)

    def find(self, name):
        return next((n for n in self.dbs if n.lower() == str(name).lower()), None)

    def owner(self, physical, but=None):
        """The database other than `but` that uses a file, if any."""
        return next((n for n, files in self.dbs.items() if n != but
                     for f in files if local(f[1]) == local(physical)), None)


ARG = r"(@\w+|N?'(?:[^']|'')*'|\d+)"


def value(token, params):
    if token.startswith("@"):
        if token[1:] not in params:
            raise SqlError(137, f'Must declare the scalar variable "{token}".', 15)
        return params[token[1:]]
    if token[0] in "N'":
        return token.lstrip("N")[1:-1].replace("''", "'")
    return int(token)


def named(args, params):
    """The "@name = value" arguments of an EXEC, by lower-case name."""
    return {k.lower(): value(v, params) for k, v in re.findall(r"@(\w+)\s*=\s*" + ARG, args)}


def bvarchar(text):
    return bytes([len(text)]) + text.encode("utf-16le")


def done(status=0, count=0):
    return struct.pack("<BHHQ", 0xFD, status, 0xC1 if status & 0x10 else 0, count)


def error(number, message, severity):
    body = struct.pack("<iBB", number, 1, severity) + struct.pack("<H", len(message)) + \
        message.encode("utf-16le") + bvarchar(ARGS.name) + bvarchar("") + struct.pack("<i", 1)
    return struct.pack("<BH", 0xAA, len(body)) + body


def result_set(columns, rows):
    """COLMETADATA and ROW tokens: int, smallint and float columns as such, the rest nvarchar."""
    kinds = []
    for i in range(len(columns)):
        v = next((row[i] for row in rows if row[i] is not None), None)
        if isinstance(v, I2):
            kinds.append(2)
        elif isinstance(v, int):
            kinds.append(4 if isinstance(v, I4) or -2**31 <= v < 2**31 else 8)
        else:
            kinds.append("f" if isinstance(v, float) else "s")
    out = struct.pack("<BH", 0x81, len(columns))
    for kind, name in zip(kinds, columns):
        info = b"\xe7\x40\x1f" + COLLATION if kind == "s" else b"\x6d\x08" if kind == "f" else bytes([0x26, kind])
        out += struct.pack("<IH", 0, 1) + info + bvarchar(name)
    for row in rows:
        out += b"\xd1"
        for kind, v in zip(kinds, row):
            if kind == "s":
                text = b"" if v is None else str(v).encode("utf-16le")
                out += b"\xff\xff" if v is None else struct.pack("<H", len(text)) + text
            elif v is None:
                out += b"\x00"
            else:
                out += b"\x08" + struct.pack("<d", v) if kind == "f" else bytes([kind]) + int(v).to_bytes(kind, "little", signed=True)
    return out


class Session(socketserver.BaseRequestHandler):
    """One client connection: prelogin, login, then SQL batches and RPC calls."""

    def handle(self):
        self.spid, self.db = next(SPIDS), None
        SESSIONS[self.spid] = self
        try:
            while True:
                kind, data = self.read()
                if kind == 0x12:  # PRELOGIN: VERSION 15.0.2000, ENCRYPTION 2 (not supported)
                    self.send(bytes([0, 0, 11, 0, 6, 1, 0, 17, 0, 1, 0xFF, 15, 0, 0x07, 0xD0, 0, 0, 2]))
                elif kind == 0x10:
                    self.answer(lambda: self.login(data))
                elif kind == 0x01:
                    self.answer(lambda: self.execute(data[struct.unpack_from("<I", data)[0]:].decode("utf-16le"), {}))
                elif kind == 0x03:
                    self.answer(lambda: self.rpc(data))
                elif kind == 0x06:
                    self.send(done(0x20))
        except (EOFError, OSError):
            pass
        finally:
            SESSIONS.pop(self.spid, None)

    def read(self):
        body = b""
        while True:
            header = self.recv(8)
            body += self.recv(struct.unpack(">H", header[2:4])[0] - 8)
            if header[1] & 1:
                return header[0], body

    def recv(self, n):
        data = b""
        while len(data) < n:
            chunk = self.request.recv(n - len(data))
            if not chunk:
                raise EOFError
            data += chunk
        return data

    def send(self, payload):
        chunks = [payload[i:i + 4088] for i in range(0, len(payload), 4088)] or [b""]
        for i, chunk in enumerate(chunks):
            last = i == len(chunks) - 1
            self.request.sendall(struct.pack(">BBHHBB", 4, last, len(chunk) + 8, self.spid, (i + 1) % 256, 0) + chunk)

    def answer(self, work):
        try:
            with LOCK:
                self.send(work())
        except SqlError as e:
            self.send(error(e.number, str(e), e.severity) + done(2))
        except sqlite3.Error as e:
            self.send(error(208 if "no such table" in str(e) else 102, str(e), 16) + done(2))
        except OSError as e:
            self.send(error(3201, f"Operating system error: {e}", 16) + done(2))

    def login(self, d):
        def field(i):
            offset, length = struct.unpack_from("<HH", d, 36 + 4 * i)
            return d[offset:offset + 2 * length]
        user = field(1).decode("utf-16le")
        password = bytes(((b ^ 0xA5) & 0x0F) << 4 | (b ^ 0xA5) >> 4 for b in field(2)).decode("utf-16le")
        if (user, password) != (ARGS.user, ARGS.password):
            raise SqlError(18456, f"Login failed for user '{user}'.", 14)
        asked = field(8).decode("utf-16le") or "master"
        db = CATALOG.find(asked)
        if db is None:
            raise SqlError(4060, f'Cannot open database "{asked}" requested by the login. The login failed.', 11)
        self.db = db
        env_db = struct.pack("<B", 1) + bvarchar(db) + bvarchar("master")
        env_collation = bytes([7, 5]) + COLLATION + b"\x00"
        ack = bytes([1]) + bytes([0x74, 0, 0, 4]) + bvarchar("Microsoft SQL Server") + bytes([15, 0, 0x07, 0xD0])
        return b"".join(struct.pack("<BH", t, len(b)) + b for t, b in
                        ((0xE3, env_db), (0xE3, env_collation), (0xAD, ack))) + done()

    def rpc(self, d):
        p = struct.unpack_from("<I", d)[0]
        n = struct.unpack_from("<H", d, p)[0]
        proc = struct.unpack_from("<H", d, p + 2)[0] if n == 0xFFFF else d[p + 2:p + 2 + 2 * n].decode("utf-16le")
        p += (4 if n == 0xFFFF else 2 + 2 * n) + 2
        params = []
        while p < len(d):
            name = d[p + 1:p + 1 + 2 * d[p]].decode("utf-16le").lstrip("@")
            p += 1 + 2 * d[p] + 1
            kind = d[p]
            if kind in (0x26, 0x68):
                size = d[p + 2]
                params.append((name, int.from_bytes(d[p + 3:p + 3 + size], "little", signed=True) if size else None))
                p += 3 + size
            elif kind == 0xE7:
                p += 8
                if struct.unpack_from("<H", d, p - 7)[0] == 0xFFFF:  # PLP: total length, then chunks
                    text, p = b"", p + 8
                    while struct.unpack_from("<I", d, p)[0]:
                        size = struct.unpack_from("<I", d, p)[0]
                        text, p = text + d[p + 4:p + 4 + size], p + 4 + size
                    params.append((name, text.decode("utf-16le")))
                    p += 4
                else:
                    size = struct.unpack_from("<H", d, p)[0]
                    params.append((name, None if size == 0xFFFF else d[p + 2:p + 2 + size].decode("utf-16le")))
                    p += 2 + (0 if size == 0xFFFF else size)
            else:
                raise SqlError(8016, f"The parameter type 0x{kind:02X} is not supported.")
        if proc != 10:
            raise SqlError(2812, f"Could not find stored procedure '{proc}'.")
        return self.execute(params[0][1], dict(params[2:]))

    def execute(self, sql, params):
        statement = sql.strip().rstrip(";").strip()
        for pattern, handler in STATEMENTS:
            m = re.fullmatch(pattern, statement, re.I | re.S)
            if m:
                sets = handler(self, params, *m.groups()) or []
                break
        else:
            sets = self.passthrough(statement, params)
        if not sets or isinstance(sets, int):
            return done(0x10, sets or 0)
        return b"".join(result_set(c, r) + done(0x10 | (i < len(sets) - 1), len(r)) for i, (c, r) in enumerate(sets))

    def passthrough(self, statement, params):
        con = sqlite3.connect(local(CATALOG.dbs[self.db][0][1]), detect_types=sqlite3.PARSE_DECLTYPES)
        try:
            cur = con.execute(statement, params)
            if cur.description:
                return [([c[0] for c in cur.description], cur.fetchall())]
            con.commit()
            return max(cur.rowcount, 0)
        finally:
            con.close()

    def existing(self, name, number, message):
        db = CATALOG.find(name)
        if db is None:
            raise SqlError(number, message.format(name))
        return db

    def in_use(self, db, number, message):
        if any(s.db == db for s in SESSIONS.values() if s is not self):
            raise SqlError(number, message.format(db))

    def databases(self, params):
        return [(["name"], [(n,) for n in sorted(CATALOG.dbs, key=str.lower)])]

    def files(self, params, name):
        db = CATALOG.find(value(name, params))
        return [(["name", "physical_name", "type"], [(f[0], f[1], I2(f[2])) for f in CATALOG.dbs.get(db, [])])]

    def sessions(self, params, name):
        db = CATALOG.find(value(name, params))
        return [(["session_id"], [(I2(spid),) for spid, s in list(SESSIONS.items()) if db and s.db == db])]

    def kill(self, params, spid):
        if int(spid) == self.spid:
            raise SqlError(6104, "Cannot use KILL to kill your own process.")
        session = SESSIONS.pop(int(spid), None)
        if session is None:
            raise SqlError(6106, f"Process ID {spid} is not an active process ID.")
        session.request.shutdown(socket.SHUT_RDWR)

    def detach(self, params, args):
        db = self.existing(named(args, params).get("dbname"), 15010, "The database '{}' does not exist. Supply a valid database name.")
        if db == "master":
            raise SqlError(7940, "System databases master, model, msdb, and tempdb cannot be detached.")
        self.in_use(db, 3703, "Cannot detach the database '{}' because it is currently in use.")
        del CATALOG.dbs[db]
        CATALOG.save()

    def attach(self, params, args):
        args = named(args, params)
        name = args.get("dbname")
        if CATALOG.find(name):
            raise SqlError(1801, f"Database '{name}' already exists. Choose a different database name.")
        paths = [args[k] for k in sorted((k for k in args if k.startswith("filename")), key=lambda k: int(k[8:]))]
        for path in paths:
            if not os.path.isfile(local(path)):
                raise SqlError(5120, f'Unable to open the physical file "{path}". Operating system error 2: "The system cannot find the file specified."')
            owner = CATALOG.owner(path)
            if owner:
                raise SqlError(5120, f'Unable to open the physical file "{path}". It is in use by database \'{owner}\'.')
        files = [[re.split(r"[\\/]", p)[-1].rsplit(".", 1)[0], p, int(p.lower().endswith(".ldf"))] for p in paths]
        if not any(f[2] for f in files):  # no log given: SQL Server builds a new one beside the data file
            files.append([files[0][0] + "_log", paths[0][:-4] + "_log.ldf", 1])
            open(local(files[-1][1]), "a").close()
        CATALOG.dbs[name] = files
        CATALOG.save()

    def drop(self, params, name):
        db = self.existing(name.replace("]]", "]"), 3701, "Cannot drop the database '{}', because it does not exist or you do not have permission.")
        if db == "master":
            raise SqlError(3708, "Cannot drop the database 'master' because it is a system database.")
        self.in_use(db, 3702, 'Cannot drop database "{}" because it is currently in use.')
        for _, physical, _ in CATALOG.dbs.pop(db):
            if os.path.exists(local(physical)):
                os.remove(local(physical))
        CATALOG.save()

    def backup(self, params, name, disk):
        db = self.existing(value(name, params), 911, "Database '{}' does not exist. Make sure that the name is entered correctly.")
        with zipfile.ZipFile(local(value(disk, params)), "w") as z:
            z.writestr("files.json", json.dumps({"database": db, "files": CATALOG.dbs[db]}))
            for i, (_, physical, _) in enumerate(CATALOG.dbs[db]):
                z.write(local(physical), str(i))

    def restore(self, params, name, disk, options):
        name, disk = value(name, params), value(disk, params)
        with zipfile.ZipFile(local(disk)) as z:
            backup = json.loads(z.read("files.json"))
            moves, replace = {}, False
            for option in re.split(r"\s*,\s*", options.strip()):
                move = re.fullmatch(r"MOVE\s+" + ARG + r"\s+TO\s+" + ARG, option, re.I)
                if move:
                    moves[value(move.group(1), params)] = value(move.group(2), params)
                elif option.upper() == "REPLACE":
                    replace = True
                elif option.upper() not in ("RECOVERY", "NORECOVERY"):
                    raise SqlError(155, f"'{option}' is not a recognized RESTORE option.")
            for logical in moves:
                if logical not in [f[0] for f in backup["files"]]:
                    raise SqlError(3234, f"Logical file '{logical}' is not part of database '{name}'. Use RESTORE FILELISTONLY to list the logical file names.")
            db = CATALOG.find(name)
            if db and not replace and db != backup["database"]:
                raise SqlError(3154, f"The backup set holds a backup of a database other than the existing '{db}' database.")
            if db:
                self.in_use(db, 3101, "Exclusive access could not be obtained because the database '{}' is in use.")
            files = [[logical, moves.get(logical, physical), kind] for logical, physical, kind in backup["files"]]
            for _, physical, _ in files:
                owner = CATALOG.owner(physical, but=db)
                if owner:
                    raise SqlError(1834, f"The file '{physical}' cannot be overwritten. It is being used by database '{owner}'.")
            for i, (_, physical, _) in enumerate(files):
                with open(local(physical), "wb") as f:
                    f.write(z.read(str(i)))
        CATALOG.dbs.pop(db, None)
        CATALOG.dbs[name] = files
        CATALOG.save()


STATEMENTS = [
    (r"SELECT name FROM sys\.databases", Session.databases),
    (r"SELECT name, physical_name, type FROM sys\.master_files WHERE database_id = DB_ID\(" + ARG + r"\)", Session.files),
    (r"SELECT session_id FROM sys\.dm_exec_sessions WHERE database_id = DB_ID\(" + ARG + r"\)", Session.sessions),
    (r"KILL\s+(\d+)", Session.kill),
    (r"EXEC(?:UTE)?\s+sp_attach_db\s+(.*)", Session.attach),
    (r"EXEC(?:UTE)?\s+sp_detach_db\s+(.*)", Session.detach),
    (r"DROP DATABASE\s+\[((?:[^\]]|\]\])+)\]", Session.drop),
    (r"BACKUP DATABASE\s+" + ARG + r"\s+TO\s+DISK\s*=\s*" + ARG, Session.backup),
    (r"RESTORE DATABASE\s+" + ARG + r"\s+FROM\s+DISK\s*=\s*" + ARG + r"\s+WITH\s+(.*)", Session.restore),
]


class Browser(socketserver.BaseRequestHandler):
    """SQL Server Browser: answers a listing (0x02, 0x03) or a request for this instance (0x04)."""

    def handle(self):
        data, sock = self.request
        asked = data[1:].rstrip(b"\0").decode("ascii", "replace").upper()
        if data[:1] in (b"\x02", b"\x03") or data[:1] == b"\x04" and asked == ARGS.instance.upper():
            text = f"ServerName;{ARGS.name};InstanceName;{ARGS.instance};IsClustered;No;Version;15.0.2000.5;tcp;{ARGS.port};;".encode()
            sock.sendto(b"\x05" + struct.pack("<H", len(text)) + text, self.client_address)


if __name__ == "__main__":
    parser = argparse.ArgumentParser(description=__doc__.split("\n")[0])
    parser.add_argument("--host", default="localhost", help="address to listen on (loopback)")
    parser.add_argument("--port", type=int, default=1433, help="TCP port of the instance")
    parser.add_argument("--browser-port", type=int, default=1434, help="UDP port of the SQL Server Browser")
    parser.add_argument("--name", default="localhost", help="server name that the Browser reports")
    parser.add_argument("--instance", default="SQLEXPRESS")
    parser.add_argument("--user", default="sa")
    parser.add_argument("--password", default="sa")
    parser.add_argument("--data", required=True, help="folder of the catalog and master database")
    ARGS = parser.parse_args()
    os.makedirs(ARGS.data, exist_ok=True)
    CATALOG = Catalog(ARGS.data)
    socketserver.ThreadingTCPServer.allow_reuse_address = True
    socketserver.ThreadingTCPServer.daemon_threads = True
    tds = socketserver.ThreadingTCPServer((ARGS.host, ARGS.port), Session)
    browser = socketserver.UDPServer((ARGS.host, ARGS.browser_port), Browser)
    threading.Thread(target=browser.serve_forever, daemon=True).start()
    signal.signal(signal.SIGTERM, signal.default_int_handler)  # stop as on Ctrl+C
    print(f"SQL Server stand-in {ARGS.name}\\{ARGS.instance} on {ARGS.host}:{ARGS.port}", flush=True)
    try:
        tds.serve_forever()
    except KeyboardInterrupt:
        pass
    finally:
        tds.server_close()
        browser.server_close()
