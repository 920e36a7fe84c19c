// Stand-in for Microsoft SQL Server written for this project: TDS 7.4 byte layouts (tokens, column types,
// row values and RPC parameter values).
using System.Buffers.Binary;
using System.Numerics;
using System.Text;

namespace SqlServer;

sealed class Buf
{
	public byte[] B = new byte[8192]; public int N;
	void Need(int n) { if (N + n > B.Length) Array.Resize(ref B, Math.Max(B.Length * 2, N + n)); }
	public void U8(int v) { Need(1); B[N++] = (byte)v; }
	public void U16(int v) { Need(2); B[N++] = (byte)v; B[N++] = (byte)(v >> 8); }
	public void I32(int v) { Need(4); BinaryPrimitives.WriteInt32LittleEndian(B.AsSpan(N), v); N += 4; }
	public void I64(long v) { Need(8); BinaryPrimitives.WriteInt64LittleEndian(B.AsSpan(N), v); N += 8; }
	public void Raw(ReadOnlySpan<byte> s) { Need(s.Length); s.CopyTo(B.AsSpan(N)); N += s.Length; }
	public void Uni(string s) => Raw(Encoding.Unicode.GetBytes(s));
	public void BV(string s) { U8(s.Length); Uni(s); }
	public void UV(string s) { U16(s.Length); Uni(s); }
	public void Put16(int at, int v) { B[at] = (byte)v; B[at + 1] = (byte)(v >> 8); }
	public void Len16(int at) => Put16(at, N - at - 2);
}

sealed class Rd
{
	readonly byte[] b; public int P;
	public Rd(byte[] b, int p = 0) { this.b = b; P = p; }
	public bool More => P < b.Length;
	public int U8() => b[P++];
	public int U16() { var v = BinaryPrimitives.ReadUInt16LittleEndian(b.AsSpan(P)); P += 2; return v; }
	public int I32() { var v = BinaryPrimitives.ReadInt32LittleEndian(b.AsSpan(P)); P += 4; return v; }
	public long I64() { var v = BinaryPrimitives.ReadInt64LittleEndian(b.AsSpan(P)); P += 8; return v; }
	public byte[] Bytes(int n) { var r = b.AsSpan(P, n).ToArray(); P += n; return r; }
	public string Uni(int chars) { var s = Encoding.Unicode.GetString(b, P, chars * 2); P += chars * 2; return s; }
	public string BV() => Uni(U8());
	public int Peek => b[P];
}

sealed class ColOut
{
	public string Name, Table, Schema, Base; public TT T; public bool Nullable = true, Ident, Key, Expr, Fixed;
}

static class Tds
{
	/// <summary>
	/// Every string column's metadata carries this one collation here, while SQL Server sends the
	/// collation each column actually has.
	/// </summary>
	public static readonly byte[] Coll = { 0x01, 0x04, 0xD0, 0x00, 0x00 }; // Arabic_CI_AS: LCID 0x0401, code page 1256
	static Encoding cp;
	public static Encoding Cp => cp ??= Encoding.GetEncoding(1256);
	static readonly DateTime Base = new(1900, 1, 1);

	static Encoding CollEnc(byte[] c)
	{
		int lcid = c[0] | c[1] << 8 | (c[2] & 0x0F) << 16;
		if (c[4] != 0) return Encoding.GetEncoding(1252);
		return (lcid & 0x3FF) is 0x01 or 0x29 or 0x20 ? Cp : (lcid & 0x3FF) is 0x19 or 0x22 or 0x23 ? Encoding.GetEncoding(1251) : Encoding.GetEncoding(1252);
	}

	static (int tok, int size) Fixed(string b) => b switch
	{
		"tinyint" => (0x30, 1), "smallint" => (0x34, 2), "int" => (0x38, 4), "bigint" => (0x7F, 8), "bit" => (0x32, 1),
		"float" => (0x3E, 8), "real" => (0x3B, 4), "money" => (0x3C, 8), "smallmoney" => (0x7A, 4),
		"datetime" => (0x3D, 8), "smalldatetime" => (0x3A, 4), _ => (0, 0)
	};

	static int Nullable(string b) => b switch
	{
		"tinyint" or "smallint" or "int" or "bigint" => 0x26, "bit" => 0x68, "float" or "real" => 0x6D,
		"money" or "smallmoney" => 0x6E, "datetime" or "smalldatetime" => 0x6F, _ => 0
	};

	public static bool HasFixed(TT t) => Fixed(t.B).tok != 0;

	/// <summary>Maps any type the server cannot send to one it can.</summary>
	public static TT Sendable(TT t, bool expr)
	{
		switch (t.B)
		{
			case "tinyint": case "smallint": case "int": case "bigint": case "bit": case "float": case "real": case "money": case "smallmoney":
			case "datetime": case "smalldatetime": case "date": case "decimal": case "numeric": case "uniqueidentifier":
			case "nvarchar": case "varchar": case "nchar": case "char": case "varbinary": case "binary": return t;
			case "ntext": case "text": case "image": return expr ? TT.Of(t.B == "image" ? "varbinary(max)" : t.B == "ntext" ? "nvarchar(max)" : "varchar(max)") : t;
			// Types not listed, such as datetime2, time, datetimeoffset, xml or sql_variant, reach
			// the client as nvarchar(4000) in this stub, whereas SQL Server sends them in their
			// own TDS 7.4 types.
			default: return TT.Of("nvarchar(4000)");
		}
	}

	public static void ColMeta(Buf o, List<ColOut> cols)
	{
		o.U8(0x81); o.U16(cols.Count);
		foreach (var c in cols)
		{
			o.I32(0);
			o.U16((c.Nullable ? 1 : 0) | (!c.Expr && !c.Ident ? 0x08 : 0) | (c.Ident ? 0x10 : 0));
			TypeInfo(o, c);
			o.BV(c.Name);
		}
	}

	public static void TypeInfo(Buf o, ColOut c)
	{
		var t = c.T;
		var f = Fixed(t.B);
		if (f.tok != 0) { if (c.Fixed) o.U8(f.tok); else { o.U8(Nullable(t.B)); o.U8(f.size); } return; }
		switch (t.B)
		{
			case "date": o.U8(0x28); return;
			case "decimal": case "numeric": o.U8(t.B == "decimal" ? 0x6A : 0x6C); o.U8(17); o.U8(Math.Clamp(t.P, 1, 38)); o.U8(t.S); return;
			case "uniqueidentifier": o.U8(0x24); o.U8(16); return;
			case "nvarchar": o.U8(0xE7); o.U16(t.L == -1 ? 0xFFFF : t.L * 2); o.Raw(Coll); return;
			case "nchar": o.U8(0xEF); o.U16(t.L * 2); o.Raw(Coll); return;
			case "varchar": o.U8(0xA7); o.U16(t.L == -1 ? 0xFFFF : t.L); o.Raw(Coll); return;
			case "char": o.U8(0xAF); o.U16(t.L); o.Raw(Coll); return;
			case "varbinary": o.U8(0xA5); o.U16(t.L == -1 ? 0xFFFF : t.L); return;
			case "binary": o.U8(0xAD); o.U16(t.L); return;
			case "ntext": case "text": case "image":
				o.U8(t.B == "ntext" ? 0x63 : t.B == "text" ? 0x23 : 0x22); o.I32(int.MaxValue);
				if (t.B != "image") o.Raw(Coll);
				o.U8(1); o.UV(c.Table ?? "");
				return;
		}
	}

	public static void Value(Buf o, ColOut c, object v)
	{
		var t = c.T; var f = Fixed(t.B);
		if (f.tok != 0)
		{
			if (v == null) { o.U8(0); return; }
			if (!c.Fixed) o.U8(f.size);
			switch (t.B)
			{
				case "tinyint": o.U8((int)(long)Conv.Cast(v, t)); break;
				case "smallint": o.U16((int)(long)Conv.Cast(v, t)); break;
				case "int": o.I32((int)(long)Conv.Cast(v, t)); break;
				case "bigint": o.I64(Conv.Long(v, t.B)); break;
				case "bit": o.U8(Conv.Long(v, "bit") != 0 ? 1 : 0); break;
				case "float": o.I64(BitConverter.DoubleToInt64Bits(Conv.Dbl(v))); break;
				case "real": o.I32(BitConverter.SingleToInt32Bits((float)Conv.Dbl(v))); break;
				case "money": { var m = (long)Math.Round(Conv.Dec(v) * 10000); o.I32((int)(m >> 32)); o.I32((int)m); break; }
				case "smallmoney": o.I32((int)Math.Round(Conv.Dec(v) * 10000)); break;
				case "datetime":
					{
						var d = Conv.Date(v); int days = (d.Date - Base).Days; long ticks = (long)Math.Round(d.TimeOfDay.Ticks * 300.0 / TimeSpan.TicksPerSecond);
						if (ticks >= 300L * 86400) { days++; ticks = 0; }
						o.I32(days); o.I32((int)ticks); break;
					}
				case "smalldatetime": { var d = Conv.Date(v); o.U16((d.Date - Base).Days); o.U16((int)Math.Round(d.TimeOfDay.TotalMinutes)); break; }
			}
			return;
		}
		switch (t.B)
		{
			case "date":
				if (v == null) { o.U8(0); return; }
				{ int days = (Conv.Date(v).Date - DateTime.MinValue).Days; o.U8(3); o.U8(days); o.U8(days >> 8); o.U8(days >> 16); }
				return;
			case "decimal": case "numeric":
				{
					if (v == null) { o.U8(0); return; }
					var m = Math.Round(Conv.Dec(v), t.S, MidpointRounding.AwayFromZero);
					var bi = BigInteger.Abs(new BigInteger(m * (decimal)Math.Pow(10, t.S)));
					var bytes = bi.ToByteArray(); var pad = new byte[16]; Array.Copy(bytes, pad, Math.Min(16, bytes.Length));
					o.U8(17); o.U8(m < 0 ? 0 : 1); o.Raw(pad);
					return;
				}
			case "uniqueidentifier":
				if (v == null || !Guid.TryParse(Conv.Str(v), out var g)) { o.U8(0); return; }
				o.U8(16); o.Raw(g.ToByteArray()); return;
			case "ntext": case "text": case "image":
				{
					if (v == null) { o.U8(0); return; }
					var bytes = Bytes(t, v);
					o.U8(16); o.Raw(new byte[16]); o.Raw(new byte[8]); o.I32(bytes.Length); o.Raw(bytes);
					return;
				}
			default:
				{
					var bytes = v == null ? null : Bytes(t, v);
					if (t.L == -1)
					{
						if (bytes == null) { o.I64(-1); return; }
						o.I64(bytes.Length); if (bytes.Length > 0) { o.I32(bytes.Length); o.Raw(bytes); }
						o.I32(0);
						return;
					}
					if (bytes == null) { o.U16(0xFFFF); return; }
					o.U16(bytes.Length); o.Raw(bytes);
					return;
				}
		}
	}

	static byte[] Bytes(TT t, object v)
	{
		switch (t.B)
		{
			case "varbinary": case "binary": case "image":
				{
					var b = v as byte[] ?? (v is string s ? Encoding.Unicode.GetBytes(s) : BitConverter.GetBytes(Conv.Long(v)).Reverse().ToArray());
					if (t.B == "binary" && b.Length < t.L) Array.Resize(ref b, t.L);
					return b;
				}
			default:
				{
					var s = v is byte[] bb ? Encoding.Unicode.GetString(bb) : Conv.Str(v);
					if (t.B is "nchar" or "char" && s.Length < t.L) s = s.PadRight(t.L);
					// Non-Unicode text is always encoded with code page 1256 here, matching the
					// single fixed collation rather than any per-column collation as SQL Server
					// would use.
					return t.Uni || t.B is not ("varchar" or "char" or "text") ? Encoding.Unicode.GetBytes(s) : Cp.GetBytes(s);
				}
		}
	}

	/// <summary>Reads one RPC parameter value: TYPE_INFO then the value, turned into a SQLite value.</summary>
	public static (object v, TT t) Param(Rd r)
	{
		int type = r.U8();
		switch (type)
		{
			case 0x1F: return (null, TT.Of("int"));
			case 0x30: return (r.U8(), TT.Of("tinyint"));
			case 0x34: return ((long)(short)r.U16(), TT.Of("smallint"));
			case 0x38: return ((long)r.I32(), TT.Of("int"));
			case 0x7F: return (r.I64(), TT.Of("bigint"));
			case 0x32: return ((long)r.U8(), TT.Of("bit"));
			case 0x3B: return (Flt(r, 4), TT.Of("real"));
			case 0x3E: return (Flt(r, 8), TT.Of("float"));
			case 0x3D: return (Dt(r, 8), TT.Of("datetime"));
			case 0x3A: return (Dt(r, 4), TT.Of("smalldatetime"));
			case 0x3C: return (Money(r, 8), TT.Of("money"));
			case 0x7A: return (Money(r, 4), TT.Of("smallmoney"));
			case 0x26: case 0x68: case 0x6D: case 0x6F: case 0x6E: case 0x24:
				{
					int max = r.U8(), len = r.U8();
					var tt = TT.Of(type switch
					{
						0x26 => max switch { 1 => "tinyint", 2 => "smallint", 4 => "int", _ => "bigint" },
						0x68 => "bit", 0x6D => max == 4 ? "real" : "float", 0x6F => max == 4 ? "smalldatetime" : "datetime",
						0x6E => max == 4 ? "smallmoney" : "money", _ => "uniqueidentifier"
					});
					if (len == 0) return (null, tt);
					object v = type switch
					{
						0x26 => len switch { 1 => (long)r.U8(), 2 => (long)(short)r.U16(), 4 => (long)r.I32(), _ => r.I64() },
						0x68 => (long)r.U8(), 0x6D => Flt(r, len), 0x6F => Dt(r, len), 0x6E => Money(r, len),
						_ => new Guid(r.Bytes(16)).ToString().ToUpperInvariant()
					};
					return (v, tt);
				}
			case 0x6A: case 0x6C:
				{
					r.U8(); int p = r.U8(), s = r.U8(), len = r.U8();
					var tt = TT.Of($"decimal({p},{s})");
					if (len == 0) return (null, tt);
					int sign = r.U8(); var mag = new BigInteger(r.Bytes(len - 1), isUnsigned: true);
					var m = (decimal)mag / (decimal)Math.Pow(10, s); if (sign == 0) m = -m;
					// Decimal and numeric parameters come out as a long when whole and otherwise
					// as a double, so digits beyond double precision are lost, unlike SQL Server,
					// which keeps the exact decimal value.
					return (m == Math.Truncate(m) ? (object)(long)m : (double)m, tt);
				}
			case 0x28: { int len = r.U8(); if (len == 0) return (null, TT.Of("date")); int d = r.U8() | r.U8() << 8 | r.U8() << 16; return (DateTime.MinValue.AddDays(d).ToString("yyyy-MM-dd"), TT.Of("date")); }
			case 0xE7: case 0xEF: case 0xA7: case 0xAF: case 0xA5: case 0xAD:
				{
					int max = r.U16(); byte[] coll = type is 0xA5 or 0xAD ? null : r.Bytes(5);
					var name = type switch { 0xE7 => "nvarchar", 0xEF => "nchar", 0xA7 => "varchar", 0xAF => "char", 0xA5 => "varbinary", _ => "binary" };
					var tt = TT.Of(name + "(" + (max == 0xFFFF ? "max" : (type is 0xE7 or 0xEF ? max / 2 : max).ToString()) + ")");
					byte[] b;
					if (max == 0xFFFF) b = Plp(r);
					else { int len = r.U16(); b = len == 0xFFFF ? null : r.Bytes(len); }
					return (b == null ? null : coll == null ? b : type is 0xE7 or 0xEF ? Encoding.Unicode.GetString(b) : CollEnc(coll).GetString(b), tt);
				}
			case 0x23: case 0x63: case 0x22:
				{
					r.I32(); byte[] coll = type == 0x22 ? null : r.Bytes(5);
					var tt = TT.Of(type == 0x23 ? "text" : type == 0x63 ? "ntext" : "image");
					int len = r.I32(); if (len == -1) return (null, tt);
					var b = r.Bytes(len);
					return (type == 0x22 ? b : type == 0x63 ? Encoding.Unicode.GetString(b) : CollEnc(coll).GetString(b), tt);
				}
		}
		// Parameter types outside the cases above, such as datetime2, time, datetimeoffset, xml or
		// table-valued parameters, are refused here with error 8009, though SQL Server accepts
		// them.
		throw new SqlErr(8009, $"The incoming tabular data stream (TDS) remote procedure call (RPC) protocol stream is incorrect. Type 0x{type:X2} is not supported by this server.");
	}

	static byte[] Plp(Rd r)
	{
		long total = r.I64(); if (total == -1) return null;
		var ms = new MemoryStream();
		for (int n; (n = r.I32()) != 0;) ms.Write(r.Bytes(n));
		return ms.ToArray();
	}

	static double Flt(Rd r, int len) => len == 4 ? BitConverter.Int32BitsToSingle(r.I32()) : BitConverter.Int64BitsToDouble(r.I64());
	/// <summary>
	/// Money values likewise become a double when they have a fraction, where SQL Server keeps four
	/// exact decimal places.
	/// </summary>
	static object Money(Rd r, int len) { decimal m = len == 4 ? r.I32() / 10000m : (((long)r.I32() << 32) | (uint)r.I32()) / 10000m; return m == Math.Truncate(m) ? (long)m : (double)m; }
	static string Dt(Rd r, int len)
	{
		if (len == 4) { int d = r.U16(), mi = r.U16(); return Base.AddDays(d).AddMinutes(mi).ToString(Conv.DtFmt); }
		int days = r.I32(); uint ticks = (uint)r.I32();
		return Base.AddDays(days).AddTicks((long)Math.Round(ticks * (TimeSpan.TicksPerSecond / 300.0))).ToString(Conv.DtFmt);
	}
}
