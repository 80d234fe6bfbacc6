// Stand-in for SQL Server: a TDS 7.4 listener for System.Data.SqlClient that runs every batch
// on a local PostgreSQL database through Npgsql. Only what this project's SQL and client use.
// Port: env SQLSERVER_PORT (1433). Database: env SQLSERVER_PG (Npgsql connection string).
using System.Globalization;
using System.Net;
using System.Net.Sockets;
using System.Text;
using Npgsql;

int port = int.Parse(Environment.GetEnvironmentVariable("SQLSERVER_PORT") ?? "1433");
string pg = Environment.GetEnvironmentVariable("SQLSERVER_PG") ?? "Host=/var/run/postgresql;Username=root;Database=elrivo";
var listener = new TcpListener(IPAddress.Loopback, port);
listener.Start();
Console.WriteLine("SQL Server stand-in on 127.0.0.1:" + port);
while (true)
{
    var client = await listener.AcceptTcpClientAsync();
    _ = Task.Run(() => new Sesion(client, pg).Atender());
}

class Sesion
{
    const int Tam = 4096;
    static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 };
    readonly TcpClient client;
    readonly NetworkStream red;
    readonly string pg;
    NpgsqlConnection db;

    public Sesion(TcpClient client, string pg) { this.client = client; red = client.GetStream(); this.pg = pg; }

    public void Atender()
    {
        try
        {
            while (true)
            {
                var (tipo, datos) = LeerMensaje();
                if (tipo < 0) break;
                var r = new Salida();
                switch (tipo)
                {
                    case 0x12: Prelogin(r); break;
                    case 0x10: Login(r); break;
                    case 0x01: Lote(datos, r); break;
                    case 0x03: Rpc(datos, r); break;
                    case 0x06: r.Done(0xFD, 0x20, 0); break;
                    default: r.Done(0xFD, 0, 0); break;
                }
                Enviar(r.ToArray());
            }
        }
        catch (IOException) { }
        catch (Exception ex) { Console.Error.WriteLine(ex); }
        finally { db?.Dispose(); client.Close(); }
    }

    (int, byte[]) LeerMensaje()
    {
        var ms = new MemoryStream();
        int tipo;
        byte estado;
        do
        {
            var cab = new byte[8];
            if (!Leer(cab)) return (-1, null);
            tipo = cab[0];
            estado = cab[1];
            var cuerpo = new byte[((cab[2] << 8) | cab[3]) - 8];
            if (!Leer(cuerpo)) return (-1, null);
            ms.Write(cuerpo);
        } while ((estado & 1) == 0);
        return (tipo, ms.ToArray());
    }

    bool Leer(byte[] b)
    {
        int n = 0;
        while (n < b.Length)
        {
            int k = red.Read(b, n, b.Length - n);
            if (k == 0) return false;
            n += k;
        }
        return true;
    }

    void Enviar(byte[] datos)
    {
        int pos = 0;
        byte id = 1;
        do
        {
            int n = Math.Min(Tam - 8, datos.Length - pos);
            var p = new byte[n + 8];
            p[0] = 0x04;
            p[1] = (byte)(pos + n >= datos.Length ? 1 : 0);
            p[2] = (byte)((n + 8) >> 8);
            p[3] = (byte)(n + 8);
            p[6] = id++;
            Array.Copy(datos, pos, p, 8, n);
            red.Write(p);
            pos += n;
        } while (pos < datos.Length);
    }

    void Prelogin(Salida r)
    {
        // VERSION, ENCRYPTION = 0x02 (not supported: no TLS), INSTOPT, THREADID, MARS, terminator
        byte[][] valores = { new byte[] { 15, 0, 0, 0, 0, 0 }, new byte[] { 2 }, new byte[] { 0 }, new byte[4], new byte[] { 0 } };
        int pos = valores.Length * 5 + 1;
        for (int i = 0; i < valores.Length; i++)
        {
            r.B((byte)i); r.B((byte)(pos >> 8)); r.B((byte)pos); r.B(0); r.B((byte)valores[i].Length);
            pos += valores[i].Length;
        }
        r.B(0xFF);
        foreach (var v in valores) r.Bytes(v);
    }

    void Login(Salida r)
    {
        // Any login is accepted, because the login packet's user, password and database are never
        // read. The session always opens the PostgreSQL database from SQLSERVER_PG, whereas SQL
        // Server checks the credentials and opens the requested database.
        db = new NpgsqlConnection(pg);
        db.Open();
        var env = new Salida();
        env.B(1); env.BVarchar("ElriVo"); env.BVarchar("master");
        r.Token(0xE3, env);
        var ack = new Salida();
        ack.B(1); ack.Bytes(new byte[] { 0x74, 0, 0, 4 }); ack.BVarchar("Microsoft SQL Server"); ack.Bytes(new byte[] { 15, 0, 0, 0 });
        r.Token(0xAD, ack);
        env = new Salida();
        // The packet size is announced as 4096 whatever the client asked for, and Enviar always
        // splits replies at that size. SQL Server instead agrees to the size the client requests,
        // within its limits.
        env.B(4); env.BVarchar(Tam.ToString()); env.BVarchar(Tam.ToString());
        r.Token(0xE3, env);
        env = new Salida();
        env.B(7); env.B(5); env.Bytes(Collation); env.B(0);
        r.Token(0xE3, env);
        r.Done(0xFD, 0, 0);
    }

    static int SaltarCabeceras(byte[] d) => BitConverter.ToInt32(d, 0);

    void Lote(byte[] d, Salida r)
    {
        int i = SaltarCabeceras(d);
        Ejecutar(Encoding.Unicode.GetString(d, i, d.Length - i), new Dictionary<string, string>(), r, false);
    }

    void Rpc(byte[] d, Salida r)
    {
        int i = SaltarCabeceras(d);
        var lector = new Lector(d, i);
        if (lector.U16() == 0xFFFF) lector.U16();            // ProcID (10 = sp_executesql)
        else lector.Pos += (d[i] | d[i + 1] << 8) * 2;      // procedure name, not used
        lector.U16();                                         // option flags
        string stmt = null;
        var valores = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        int n = 0;
        while (lector.Pos < d.Length)
        {
            string nombre = lector.BVarchar();
            lector.B();
            string valor = lector.Valor();
            if (n == 0) stmt = valor == null ? "" : valor.Substring(1, valor.Length - 2).Replace("''", "'");
            else if (n > 1) valores[nombre] = valor;
            n++;
        }
        Ejecutar(stmt, valores, r, true);
    }

    void Ejecutar(string sql, Dictionary<string, string> valores, Salida r, bool rpc)
    {
        byte fin = rpc ? (byte)0xFF : (byte)0xFD;
        try
        {
            using var cmd = new NpgsqlCommand(Traductor.Traducir(sql, valores), db);
            using var dr = cmd.ExecuteReader();
            var partes = new List<Salida>();
            do
            {
                var parte = new Salida();
                if (dr.FieldCount > 0) Resultado(dr, parte, fin);
                else parte.Done(fin, dr.RecordsAffected >= 0 ? 0x10 : 0, Math.Max(dr.RecordsAffected, 0));
                partes.Add(parte);
            } while (dr.NextResult());
            for (int k = 0; k < partes.Count; k++)
            {
                var b = partes[k].ToArray();
                if (k < partes.Count - 1 || rpc) b[b.Length - 12] |= 0x01;    // DONE_MORE
                r.Bytes(b);
            }
            // The RPC reply always carries return status 0 and never sends parameter values back,
            // whereas sp_executesql on SQL Server returns the values of OUTPUT parameters.
            if (rpc) { r.B(0x79); r.Bytes(new byte[4]); r.Done(0xFE, 0, 0); }
        }
        catch (Exception ex) when (ex is PostgresException || ex is NpgsqlException || ex is FormatException)
        {
            var e = new Salida();
            e.Bytes(BitConverter.GetBytes(50000)); e.B(1); e.B(16);
            e.UsVarchar(ex.Message); e.BVarchar("ElriVo"); e.BVarchar(""); e.Bytes(BitConverter.GetBytes(1));
            r.Token(0xAA, e);
            r.Done(rpc ? (byte)0xFE : (byte)0xFD, 0x02, 0);
        }
    }

    static void Resultado(NpgsqlDataReader dr, Salida r, byte fin)
    {
        var filas = new List<object[]>();
        while (dr.Read())
        {
            var f = new object[dr.FieldCount];
            dr.GetValues(f);
            filas.Add(f);
        }
        int n = dr.FieldCount;
        var tipos = new Type[n];
        var escalas = new byte[n];
        for (int c = 0; c < n; c++)
        {
            tipos[c] = dr.GetFieldType(c);
            if (tipos[c] == typeof(decimal))
                escalas[c] = (byte)Math.Min(12, filas.Select(f => f[c] is decimal m ? m.Scale : 0).DefaultIfEmpty(0).Max());
        }
        r.B(0x81); r.U16(n);
        for (int c = 0; c < n; c++)
        {
            r.Bytes(new byte[4]); r.U16(1);
            var t = tipos[c];
            if (t == typeof(int) || t == typeof(short)) { r.B(0x26); r.B(4); }
            else if (t == typeof(long)) { r.B(0x26); r.B(8); }
            else if (t == typeof(decimal)) { r.B(0x6A); r.B(17); r.B(38); r.B(escalas[c]); }
            else if (t == typeof(double) || t == typeof(float)) { r.B(0x6D); r.B(8); }
            else if (t == typeof(bool)) { r.B(0x68); r.B(1); }
            else if (t == typeof(DateTime)) { r.B(0x6F); r.B(8); }
            else { r.B(0xE7); r.U16(8000); r.Bytes(Collation); }
            r.BVarchar(dr.GetName(c));
        }
        foreach (var f in filas)
        {
            r.B(0xD1);
            for (int c = 0; c < n; c++)
            {
                object v = f[c];
                var t = tipos[c];
                bool nulo = v == null || v is DBNull;
                if (t == typeof(int) || t == typeof(short)) { if (nulo) r.B(0); else { r.B(4); r.Bytes(BitConverter.GetBytes(Convert.ToInt32(v))); } }
                else if (t == typeof(long)) { if (nulo) r.B(0); else { r.B(8); r.Bytes(BitConverter.GetBytes((long)v)); } }
                else if (t == typeof(decimal))
                {
                    if (nulo) { r.B(0); continue; }
                    decimal m = Math.Round((decimal)v, escalas[c]);
                    var entero = System.Numerics.BigInteger.Abs(new System.Numerics.BigInteger(m * Pot(escalas[c])));
                    var b = new byte[16];
                    entero.ToByteArray(isUnsigned: true).CopyTo(b, 0);
                    r.B(17); r.B((byte)(m < 0 ? 0 : 1)); r.Bytes(b);
                }
                else if (t == typeof(double) || t == typeof(float)) { if (nulo) r.B(0); else { r.B(8); r.Bytes(BitConverter.GetBytes(Convert.ToDouble(v))); } }
                else if (t == typeof(bool)) { if (nulo) r.B(0); else { r.B(1); r.B((byte)((bool)v ? 1 : 0)); } }
                else if (t == typeof(DateTime))
                {
                    if (nulo) { r.B(0); continue; }
                    var fecha = (DateTime)v;
                    r.B(8);
                    r.Bytes(BitConverter.GetBytes((fecha.Date - new DateTime(1900, 1, 1)).Days));
                    r.Bytes(BitConverter.GetBytes((uint)Math.Round(fecha.TimeOfDay.TotalMilliseconds * 0.3)));
                }
                else if (nulo) r.U16(0xFFFF);
                else
                {
                    string s = Convert.ToString(v, CultureInfo.InvariantCulture);
                    // Every type not matched above, varchar and char included, goes out as
                    // nvarchar(4000), and longer text is cut at 4000 characters. SQL Server keeps
                    // varchar as varchar and returns the whole value of a max-length column.
                    if (s.Length > 4000) s = s.Substring(0, 4000);
                    r.U16(s.Length * 2); r.Bytes(Encoding.Unicode.GetBytes(s));
                }
            }
        }
        r.Done(fin, 0x10, filas.Count);
    }

    static decimal Pot(int e) { decimal p = 1; for (int i = 0; i < e; i++) p *= 10; return p; }
}

// Bytes of a response, little-endian as TDS wants
class Salida
{
    readonly MemoryStream ms = new();
    public void B(byte b) => ms.WriteByte(b);
    public void U16(int v) { B((byte)v); B((byte)(v >> 8)); }
    public void Bytes(byte[] b) => ms.Write(b);
    public void BVarchar(string s) { B((byte)s.Length); Bytes(Encoding.Unicode.GetBytes(s)); }
    public void UsVarchar(string s) { U16(s.Length); Bytes(Encoding.Unicode.GetBytes(s)); }
    public void Token(byte t, Salida cuerpo) { var b = cuerpo.ToArray(); B(t); U16(b.Length); Bytes(b); }
    public void Done(byte token, int estado, long filas) { B(token); U16(estado); U16(0); Bytes(BitConverter.GetBytes(filas)); }
    public byte[] ToArray() => ms.ToArray();
}

// Reads RPC parameters; each value comes back as a SQL literal (strings untyped) or NULL
class Lector
{
    readonly byte[] d;
    public int Pos;
    public Lector(byte[] d, int pos) { this.d = d; Pos = pos; }
    public byte B() => d[Pos++];
    public int U16() { int v = d[Pos] | d[Pos + 1] << 8; Pos += 2; return v; }
    byte[] Toma(int n) { var b = new byte[n]; Array.Copy(d, Pos, b, 0, n); Pos += n; return b; }
    public string BVarchar() { int n = B(); return Encoding.Unicode.GetString(Toma(n * 2)); }

    public string Valor()
    {
        byte tipo = B();
        switch (tipo)
        {
            case 0x26:
                { B(); int n = B(); if (n == 0) return "NULL"; var b = Toma(n); long v = n == 1 ? b[0] : n == 2 ? BitConverter.ToInt16(b) : n == 4 ? BitConverter.ToInt32(b) : BitConverter.ToInt64(b); return v.ToString(CultureInfo.InvariantCulture); }
            case 0x68:
                { B(); int n = B(); return n == 0 ? "NULL" : B() != 0 ? "1" : "0"; }
            case 0x6D:
                { B(); int n = B(); if (n == 0) return "NULL"; var b = Toma(n); return (n == 4 ? BitConverter.ToSingle(b) : BitConverter.ToDouble(b)).ToString("R", CultureInfo.InvariantCulture); }
            case 0x6A:
            case 0x6C:
                {
                    B(); B(); int escala = B(); int n = B(); if (n == 0) return "NULL";
                    bool positivo = B() == 1;
                    var entero = new System.Numerics.BigInteger(Toma(n - 1), isUnsigned: true);
                    string s = entero.ToString().PadLeft(escala + 1, '0');
                    if (escala > 0) s = s.Insert(s.Length - escala, ".");
                    return (positivo ? "" : "-") + s;
                }
            case 0x6F:
                {
                    B(); int n = B(); if (n == 0) return "NULL"; var b = Toma(n);
                    var f = n == 4 ? new DateTime(1900, 1, 1).AddDays(BitConverter.ToUInt16(b)).AddMinutes(BitConverter.ToUInt16(b, 2))
                                   : new DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(b)).AddMilliseconds(BitConverter.ToUInt32(b, 4) / 0.3);
                    return "'" + f.ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture) + "'";
                }
            case 0xE7: case 0xEF: case 0xA7: case 0xAF:
                {
                    int max = U16(); Toma(5);
                    bool unicode = tipo == 0xE7 || tipo == 0xEF;
                    byte[] b;
                    if (max == 0xFFFF)
                    {
                        ulong total = BitConverter.ToUInt64(Toma(8));
                        if (total == ulong.MaxValue) return "NULL";
                        var ms = new MemoryStream();
                        for (int k; (k = BitConverter.ToInt32(Toma(4))) > 0;) ms.Write(Toma(k));
                        b = ms.ToArray();
                    }
                    else
                    {
                        int n = U16(); if (n == 0xFFFF) return "NULL"; b = Toma(n);
                    }
                    string s = unicode ? Encoding.Unicode.GetString(b) : Encoding.Latin1.GetString(b);
                    return "'" + s.Replace("'", "''") + "'";
                }
            default:
                throw new FormatException("Tipo de parametro TDS no soportado: 0x" + tipo.ToString("X2"));
        }
    }
}
