// Stand-in for Microsoft SQL Server written for this project: databases (one SQLite file each, listed in
// master), SQLite calls, the T-SQL functions and collation registered in SQLite, and the table catalog.
using System.Collections.Concurrent;
using System.Globalization;
using System.Text;
using Microsoft.Data.Sqlite;
using SQLitePCL;

namespace SqlServer;

sealed class SqlErr : Exception
{
	public int Num; public byte Cls;
	public SqlErr(int n, string m, byte cls = 16) : base(m) { Num = n; Cls = cls; }
}

sealed class Col { public string Name; public TT Type; public bool NotNull, Ident, Key; }

sealed class Tbl
{
	public string Name, PkName; public List<Col> Cols = new();
	public Col Find(string n) => Cols.Find(c => c.Name.Eq(n));
}

static class Lite
{
	public static List<object[]> Rows(sqlite3 db, string sql, params object[] args)
	{
		var res = new List<object[]>();
		while (sql.Trim().Length > 0)
		{
			if (raw.sqlite3_prepare_v2(db, sql, out var st, out var tail) != raw.SQLITE_OK) { Session.Trace("failed: " + sql); throw Fail(db); }
			using (st)
			{
				if (st == null || st.IsInvalid) break;
				for (int i = 1; i <= raw.sqlite3_bind_parameter_count(st); i++) Bind(st, i, i <= args.Length ? args[i - 1] : null);
				int rc;
				while ((rc = raw.sqlite3_step(st)) == raw.SQLITE_ROW)
				{
					var r = new object[raw.sqlite3_column_count(st)];
					for (int i = 0; i < r.Length; i++) r[i] = Get(st, i);
					res.Add(r);
				}
				if (rc != raw.SQLITE_DONE) throw Fail(db);
			}
			sql = tail ?? "";
		}
		return res;
	}
	public static void Exec(sqlite3 db, string sql, params object[] args) => Rows(db, sql, args);
	public static object Scalar(sqlite3 db, string sql, params object[] args) { var r = Rows(db, sql, args); return r.Count > 0 && r[0].Length > 0 ? r[0][0] : null; }
	public static SqlErr Fail(sqlite3 db) => new(0, raw.sqlite3_errmsg(db).utf8_to_string());

	public static void Bind(sqlite3_stmt st, int i, object v)
	{
		switch (v)
		{
			case null: raw.sqlite3_bind_null(st, i); break;
			case long l: raw.sqlite3_bind_int64(st, i, l); break;
			case int n: raw.sqlite3_bind_int64(st, i, n); break;
			case bool b: raw.sqlite3_bind_int64(st, i, b ? 1 : 0); break;
			case double d: raw.sqlite3_bind_double(st, i, d); break;
			case byte[] a: raw.sqlite3_bind_blob(st, i, a); break;
			default: raw.sqlite3_bind_text(st, i, v.ToString()); break;
		}
	}

	public static object Get(sqlite3_stmt st, int i) => raw.sqlite3_column_type(st, i) switch
	{
		raw.SQLITE_INTEGER => raw.sqlite3_column_int64(st, i),
		raw.SQLITE_FLOAT => raw.sqlite3_column_double(st, i),
		raw.SQLITE_TEXT => raw.sqlite3_column_text(st, i).utf8_to_string(),
		raw.SQLITE_BLOB => raw.sqlite3_column_blob(st, i).ToArray(),
		_ => null
	};

	static object Val(sqlite3_value v) => raw.sqlite3_value_type(v) switch
	{
		raw.SQLITE_INTEGER => raw.sqlite3_value_int64(v),
		raw.SQLITE_FLOAT => raw.sqlite3_value_double(v),
		raw.SQLITE_TEXT => raw.sqlite3_value_text(v).utf8_to_string(),
		raw.SQLITE_BLOB => raw.sqlite3_value_blob(v).ToArray(),
		_ => null
	};

	public static void Fn(sqlite3 db, string name, int n, Func<object[], object> f, bool det = true) =>
		raw.sqlite3_create_function(db, name, n, det ? raw.SQLITE_DETERMINISTIC : 0, null, (ctx, ud, args) =>
		{
			try
			{
				var a = new object[args.Length];
				for (int i = 0; i < a.Length; i++) a[i] = Val(args[i]);
				switch (f(a))
				{
					case null: raw.sqlite3_result_null(ctx); break;
					case long l: raw.sqlite3_result_int64(ctx, l); break;
					case int x: raw.sqlite3_result_int64(ctx, x); break;
					case double d: raw.sqlite3_result_double(ctx, d); break;
					case byte[] b: raw.sqlite3_result_blob(ctx, b); break;
					case var o: raw.sqlite3_result_text(ctx, o.ToString()); break;
				}
			}
			catch (SqlErr e) { raw.sqlite3_result_error(ctx, "#" + e.Num + "#" + e.Message); }
			catch (Exception e) { raw.sqlite3_result_error(ctx, e.Message); }
		});
}

/// <summary>Conversions between stored SQLite values and SQL Server types.</summary>
static class Conv
{
	public static readonly CultureInfo Inv = CultureInfo.InvariantCulture;
	public const string DtFmt = "yyyy-MM-dd HH:mm:ss.fff";
	static readonly DateTime Base = new(1900, 1, 1);
	static readonly string[] Fmts = { "yyyy-MM-dd HH:mm:ss.FFFFFFF", "yyyy-MM-dd HH:mm", "yyyy-MM-dd", "yyyy-MM-ddTHH:mm:ss.FFFFFFF", "yyyyMMdd", "yyyyMMdd HH:mm:ss.FFFFFFF", "yyyy/MM/dd", "yyyy/MM/dd HH:mm:ss.FFFFFFF", "HH:mm:ss.FFFFFFF", "HH:mm" };

	public static DateTime Date(object v)
	{
		switch (v)
		{
			case long l: return Base.AddDays(l);
			case double d: return Base.AddDays(d);
			case string s:
				s = s.Trim();
				if (s == "") return Base;
				if (DateTime.TryParseExact(s, Fmts, Inv, DateTimeStyles.AllowWhiteSpaces, out var r)) return s.Length <= 12 && s.Contains(':') ? Base + r.TimeOfDay : r;
				if (DateTime.TryParse(s, Inv, DateTimeStyles.None, out r)) return r;
				break;
		}
		throw new SqlErr(241, "Conversion failed when converting date and/or time from character string.");
	}

	/// <summary>A stored datetime as SQL Server keeps it (1/300 s), for comparing; null when not a date.</summary>
	public static long? Ticks(string s)
	{
		try { var d = Date(s); return (d.Date - Base).Days * 25920000L + (long)Math.Round(d.TimeOfDay.Ticks * 300.0 / TimeSpan.TicksPerSecond); }
		catch (SqlErr) { return null; }
	}

	public static long Long(object v, string type = "int")
	{
		switch (v)
		{
			case long l: return l;
			case double d: return (long)Math.Truncate(d);
			case string s:
				s = s.Trim();
				if (s == "") return 0;
				if (long.TryParse(s, NumberStyles.AllowLeadingSign, Inv, out var n)) return n;
				if (type == "bit") { if (s.Eq("true")) return 1; if (s.Eq("false")) return 0; }
				throw new SqlErr(245, $"Conversion failed when converting the nvarchar value '{s}' to data type {type}.");
		}
		throw new SqlErr(529, $"Explicit conversion to data type {type} is not allowed.");
	}

	public static double Dbl(object v, string type = "float")
	{
		switch (v)
		{
			case long l: return l;
			case double d: return d;
			case string s:
				if (s.Trim() == "") return 0;
				if (double.TryParse(s, NumberStyles.Float, Inv, out var d2)) return d2;
				throw new SqlErr(8114, $"Error converting data type nvarchar to {type}.");
		}
		throw new SqlErr(529, $"Explicit conversion to data type {type} is not allowed.");
	}

	public static decimal Dec(object v) => v switch
	{
		long l => l,
		double d => (decimal)d,
		string s when decimal.TryParse(s.Trim(), NumberStyles.Float, Inv, out var m) => m,
		string s when s.Trim() == "" => 0m,
		_ => throw new SqlErr(8114, "Error converting data type nvarchar to numeric.")
	};

	public static string Str(object v) => v switch
	{
		null => null,
		string s => s,
		double d => d.ToString("R", Inv),
		byte[] b => Encoding.Unicode.GetString(b),
		_ => Convert.ToString(v, Inv)
	};

	/// <summary>CAST / CONVERT as SQL Server does them, on stored values.</summary>
	public static object Cast(object v, TT t)
	{
		if (v == null) return null;
		switch (t.B)
		{
			case "bit": return Long(v, "bit") != 0 ? 1L : 0L;
			case "tinyint": case "smallint": case "int": case "bigint":
				{
					var l = Long(v, t.B);
					long max = t.B switch { "tinyint" => 255, "smallint" => short.MaxValue, "int" => int.MaxValue, _ => long.MaxValue };
					long min = t.B switch { "tinyint" => 0, "smallint" => short.MinValue, "int" => int.MinValue, _ => long.MinValue };
					if (l > max || l < min) throw new SqlErr(220, $"Arithmetic overflow error for data type {t.B}, value = {l}.");
					return l;
				}
			case "float": case "real": return Dbl(v, t.B);
			case "decimal": case "numeric": case "money": case "smallmoney":
				{
					var m = Math.Round(Dec(v), t.B is "decimal" or "numeric" ? t.S : 4, MidpointRounding.AwayFromZero);
					// Decimal, numeric and money results come back as a long when whole and a
					// double otherwise, so digits beyond a double's precision are lost, unlike SQL
					// Server, which keeps them exactly.
					return m == Math.Truncate(m) && Math.Abs(m) < long.MaxValue ? (object)(long)m : (double)m;
				}
			// All three date-time types come out with milliseconds and no further rounding, unlike
			// SQL Server, which rounds datetime to .000, .003 or .007 seconds, smalldatetime to
			// the minute, and gives datetime2 seven fractional digits.
			case "datetime": case "smalldatetime": case "datetime2": return Date(v).ToString(DtFmt, Inv);
			case "date": return Date(v).ToString("yyyy-MM-dd", Inv);
			case "binary": case "varbinary": case "image": return v is byte[] ? v : v is string s0 ? Encoding.Unicode.GetBytes(s0) : BitConverter.GetBytes(Long(v)).Reverse().ToArray();
			default:
				{
					string s = Str(v);
					return t.L > 0 && s.Length > t.L ? s[..t.L] : s;
				}
		}
	}

	public static object Plus(object a, object b)
	{
		if (a == null || b == null) return null;
		if (a is string x && b is string y) return x + y;
		if (a is byte[] p && b is byte[] q) return p.Concat(q).ToArray();
		if (a is string || b is string)
		{
			var s = (a as string ?? (string)b).Trim(); var o = a is string ? b : a;
			if (s == "") s = "0";
			if (o is long && long.TryParse(s, out var l)) return l + (long)o;
			// A string that parses as a double is added as a number, so '1.5' + 1 gives 2.5 here,
			// where SQL Server converts the string to int and raises error 245.
			if (double.TryParse(s, NumberStyles.Float, Inv, out var d)) return d + Dbl(o);
			throw new SqlErr(245, $"Conversion failed when converting the varchar value '{s}' to data type int.");
		}
		if (a is long la && b is long lb) return la + lb;
		return Dbl(a) + Dbl(b);
	}

	public static int Cmp(string a, string b)
	{
		int la = a.Length, lb = b.Length;
		while (la > 0 && a[la - 1] == ' ') la--;
		while (lb > 0 && b[lb - 1] == ' ') lb--;
		for (int i = 0, n = Math.Min(la, lb); i < n; i++)
		{
			int x = a[i], y = b[i];
			// Only ASCII a to z are folded to upper case, so 'é' and 'É' compare as different,
			// unlike SQL Server's case-insensitive collations, which also fold accented and other
			// non-ASCII letters.
			if (x >= 'a' && x <= 'z') x -= 32;
			if (y >= 'a' && y <= 'z') y -= 32;
			if (x != y) return x - y;
		}
		return la - lb;
	}
}

/// <summary>The databases: master.sqlite holds sysdatabases; each database is its own file.</summary>
static class Dbs
{
	public static string Dir;
	static readonly object L = new();
	public static int DdlVer;
	public static readonly ConcurrentDictionary<string, int> Gen = new(IC);
	static SqliteConnection master;

	const string MetaSql = "PRAGMA journal_mode=WAL;" +
		"CREATE TABLE IF NOT EXISTS __meta(kind TEXT, tbl TEXT COLLATE NOCASE, col TEXT COLLATE NOCASE, name TEXT COLLATE NOCASE, val TEXT);" +
		"CREATE TABLE IF NOT EXISTS __ident(id INTEGER PRIMARY KEY, tbl TEXT COLLATE NOCASE, col TEXT COLLATE NOCASE, next INTEGER, incr INTEGER, seed INTEGER);";

	public static void Init(string dir)
	{
		Dir = dir;
		master = Open("master.sqlite", null);
		Lite.Exec(master.Handle, MetaSql + "CREATE TABLE IF NOT EXISTS sysdatabases(name nvarchar(128) COLLATE TCI NOT NULL, dbid smallint, crdate datetime, filename nvarchar(260) COLLATE TCI);" +
			"INSERT INTO sysdatabases SELECT 'master', 1, strftime('%Y-%m-%d %H:%M:%f','now','localtime'), 'master.sqlite' WHERE NOT EXISTS (SELECT 1 FROM sysdatabases WHERE name = 'master');");
	}

	/// <summary>Canonical name and file of a database, or null.</summary>
	public static (string name, string file, int gen)? Find(string name)
	{
		lock (L)
		{
			var r = Lite.Rows(master.Handle, "SELECT name, filename FROM sysdatabases WHERE name = ?1", name.Trim());
			if (r.Count == 0) return null;
			return ((string)r[0][0], (string)r[0][1], Gen.GetValueOrDefault((string)r[0][0]));
		}
	}

	public static SqliteConnection Open(string file, Session s)
	{
		var c = new SqliteConnection(new SqliteConnectionStringBuilder { DataSource = Path.Combine(Dir, file), Pooling = false }.ToString());
		c.Open();
		Setup(c.Handle, s);
		return c;
	}

	public static void Create(string name)
	{
		if (name.Length == 0 || name.Length > 128) throw new SqlErr(102, $"Incorrect syntax near '{name}'.");
		lock (L)
		{
			if (Lite.Scalar(master.Handle, "SELECT count(*) FROM sysdatabases WHERE name = ?1", name) is long n && n > 0)
				throw new SqlErr(1801, $"Database '{name}' already exists. Choose a different database name.");
			var file = new string(name.ToLowerInvariant().Select(ch => char.IsLetterOrDigit(ch) || ch is '_' or '-' ? ch : '_').ToArray()) + ".sqlite";
			while (Lite.Scalar(master.Handle, "SELECT count(*) FROM sysdatabases WHERE filename = ?1", file) is long m && m > 0) file = "_" + file;
			foreach (var f in new[] { "", "-wal", "-shm" }) File.Delete(Path.Combine(Dir, file + f));
			using (var c = Open(file, null)) Lite.Exec(c.Handle, MetaSql);
			Lite.Exec(master.Handle, "INSERT INTO sysdatabases VALUES(?1, (SELECT max(dbid) + 1 FROM sysdatabases), strftime('%Y-%m-%d %H:%M:%f','now','localtime'), ?2)", name, file);
			Gen[name] = Gen.GetValueOrDefault(name) + 1;
		}
	}

	public static void Drop(string name)
	{
		lock (L)
		{
			var d = Find(name) ?? throw new SqlErr(3701, $"Cannot drop the database '{name}', because it does not exist or you do not have permission.");
			if (d.name.Eq("master")) throw new SqlErr(3708, "Cannot drop the database 'master' because it is a system database.");
			Lite.Exec(master.Handle, "DELETE FROM sysdatabases WHERE name = ?1", d.name);
			foreach (var f in new[] { "", "-wal", "-shm" }) File.Delete(Path.Combine(Dir, d.file + f));
			Gen[d.name] = Gen.GetValueOrDefault(d.name) + 1;
		}
	}

	static void Setup(sqlite3 db, Session s)
	{
		raw.sqlite3_busy_timeout(db, 30000);
		raw.sqlite3_create_collation(db, "TCI", null, (_, a, b) => Conv.Cmp(a, b));
		raw.sqlite3_create_collation(db, "TDT", null, (_, a, b) => Conv.Ticks(a) is long x && Conv.Ticks(b) is long y ? x.CompareTo(y) : string.CompareOrdinal(a, b));
		Lite.Fn(db, "tplus", 2, a => Conv.Plus(a[0], a[1]));
		Lite.Fn(db, "tlen", 1, a => a[0] == null ? null : (long)Conv.Str(a[0]).TrimEnd(' ').Length);
		// Any number gives 8 here, whereas SQL Server's DATALENGTH gives the storage size of the
		// value's type, such as 4 for int or 1 for tinyint.
		Lite.Fn(db, "tdatalength", 1, a => a[0] switch { null => null, byte[] b => (long)b.Length, string x => 2L * x.Length, _ => 8L });
		Lite.Fn(db, "tcharindex", -1, a =>
		{
			if (a[0] == null || a[1] == null) return null;
			string f = Conv.Str(a[0]), x = Conv.Str(a[1]);
			int st = a.Length > 2 && a[2] != null ? Math.Max(0, (int)Conv.Long(a[2]) - 1) : 0;
			return st > x.Length ? 0L : (long)(x.IndexOf(f, st, StringComparison.OrdinalIgnoreCase) + 1);
		});
		Lite.Fn(db, "tleft", 2, a => Side(a, true));
		Lite.Fn(db, "tright", 2, a => Side(a, false));
		Lite.Fn(db, "tstr", -1, a =>
		{
			if (a[0] == null) return null;
			int len = a.Length > 1 ? (int)Conv.Long(a[1]) : 10, dec = a.Length > 2 ? (int)Conv.Long(a[2]) : 0;
			var s = Math.Round(Conv.Dbl(a[0]), Math.Min(dec, 15), MidpointRounding.AwayFromZero).ToString("F" + dec, Conv.Inv);
			return s.Length > len ? new string('*', len) : s.PadLeft(len);
		});
		Lite.Fn(db, "tcast", -1, a => Conv.Cast(a[0], TT.Of((string)a[1])));
		Lite.Fn(db, "tnewid", 0, a => Guid.NewGuid().ToString().ToUpperInvariant(), false);
		Lite.Fn(db, "tident", 0, a => s?.LastIdent, false);
		Lite.Fn(db, "tsetident", 1, a => { if (s != null) s.LastIdent = a[0]; return a[0]; }, false);
		Lite.Fn(db, "trowcount", 0, a => s?.RowCount ?? 0, false);
		Lite.Fn(db, "tobjid", 1, a => a[0] == null ? null : ObjId(db, ((string)a[0]).Replace("[", "").Replace("]", "")), false);
	}

	static object Side(object[] a, bool left)
	{
		if (a[0] == null || a[1] == null) return null;
		var s = Conv.Str(a[0]); var n = (int)Conv.Long(a[1]);
		if (n < 0) throw new SqlErr(536, $"Invalid length parameter passed to the {(left ? "left" : "right")} function.");
		n = Math.Min(n, s.Length);
		return left ? s[..n] : s[^n..];
	}

	static object ObjId(sqlite3 db, string n)
	{
		n = n.NoDbo();
		return Lite.Scalar(db, "SELECT rowid FROM sqlite_master WHERE type IN ('table','view') AND name = ?1 COLLATE NOCASE", n)
			?? Lite.Scalar(db, "SELECT 1000000 + rowid FROM __meta WHERE name = ?1", n);
	}

	const string Objs = "(SELECT * FROM (SELECT name COLLATE NOCASE AS name, tobjid(name) AS object_id, tobjid(name) AS id, CASE type WHEN 'view' THEN 'V' ELSE 'U' END AS type, CASE type WHEN 'view' THEN 'V' ELSE 'U' END AS xtype, 0 AS parent_object_id FROM sqlite_master WHERE type IN ('table','view') AND name NOT LIKE '\\_\\_%' ESCAPE '\\' " +
		"UNION ALL SELECT name, 1000000 + rowid, 1000000 + rowid, t, t, CASE WHEN kind IN ('df','pk') THEN tobjid(tbl) ELSE 0 END FROM (SELECT rowid, *, CASE kind WHEN 'proc' THEN 'P' WHEN 'func' THEN 'FN' WHEN 'df' THEN 'D' ELSE 'PK' END AS t FROM __meta))";

	/// <summary>The catalog views the project reads, built over sqlite_master and __meta.</summary>
	public static string SysView(string n, bool bare, Func<string> master) => (n.ToLowerInvariant(), bare) switch
	{
		("databases", false) => $"(SELECT name, dbid AS database_id, crdate AS create_date FROM {master()}sysdatabases)",
		("sysdatabases", true) => master() is var m && m != "" ? m + "sysdatabases" : null,
		("columns", false) => "(SELECT tobjid(m.name) AS object_id, p.cid + 1 AS column_id, p.name COLLATE NOCASE AS name, p.type AS type_name, 1 - p.\"notnull\" AS is_nullable FROM sqlite_master m, pragma_table_info(m.name) p WHERE m.type IN ('table','view') AND m.name NOT LIKE '\\_\\_%' ESCAPE '\\')",
		("default_constraints", false) => "(SELECT d.name AS name, tobjid(d.name) AS object_id, tobjid(d.tbl) AS parent_object_id, (SELECT p.cid + 1 FROM pragma_table_info(d.tbl) p WHERE p.name = d.col COLLATE NOCASE) AS parent_column_id, 'D' AS type, d.val AS definition FROM __meta d WHERE d.kind = 'df')",
		("objects", false) or ("sysobjects", true) => Objs + ")",
		("tables", false) => Objs + " WHERE type = 'U')",
		("procedures", false) => Objs + " WHERE type = 'P')",
		_ => null
	};

	public static Tbl Load(sqlite3 db, string schema, string name)
	{
		string sc = schema == null ? "" : T.Q(schema) + ".";
		var nm = Lite.Scalar(db, $"SELECT name FROM {sc}sqlite_master WHERE type IN ('table','view') AND name = ?1 COLLATE NOCASE", name) as string;
		if (nm == null || nm.StartsWith("__")) return null;
		var t = new Tbl { Name = nm };
		var ids = Lite.Rows(db, $"SELECT col FROM {sc}__ident WHERE tbl = ?1", nm).Select(r => (string)r[0]).ToList();
		var pk = Lite.Rows(db, $"SELECT name, col FROM {sc}__meta WHERE kind = 'pk' AND tbl = ?1", nm);
		var keys = pk.Count > 0 ? ((string)pk[0][1]).Split(',') : Array.Empty<string>();
		t.PkName = pk.Count > 0 ? (string)pk[0][0] : null;
		foreach (var r in Lite.Rows(db, $"PRAGMA {sc}table_info({T.Q(nm)})"))
		{
			var cn = (string)r[1];
			t.Cols.Add(new Col
			{
				Name = cn, Type = TT.Of(r[2] as string ?? ""), Ident = ids.Contains(cn, IC),
				Key = keys.Contains(cn, IC), NotNull = (long)r[3] == 1
			});
			if (t.Cols[^1].Ident || t.Cols[^1].Key) t.Cols[^1].NotNull = true;
		}
		return t;
	}
}
