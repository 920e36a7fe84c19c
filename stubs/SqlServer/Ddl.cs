// Stand-in for Microsoft SQL Server written for this project: CREATE/ALTER/DROP TABLE and the rest of the
// DDL, kept in SQLite with T-SQL types as declared types and the SQL Server extras (identity, key and
// default constraint names, procedure text) in the tables __meta and __ident of each database file.
using SQLitePCL;

namespace SqlServer;

/// <summary>
/// SQL Server checks the foreign keys and CHECK constraints it is given. Here, table-level FOREIGN
/// KEY and CHECK elements in Ddl.Element are skipped, and so are column-level REFERENCES and CHECK
/// clauses, so none of them is stored or enforced.
/// </summary>
sealed class ColDef
{
	public string Name, OldName, Dflt, DfName, DfText; public TT Type; public bool NotNull, Pk, Unique, Const = true;
	public long? Seed, Incr, IdentId;

	public string Sql()
	{
		var s = T.Q(Name) + " " + Type.Decl;
		if (Type.Str && Type.B != "uniqueidentifier") s += " COLLATE TCI";
		if (Type.B is "datetime" or "smalldatetime" or "date") s += " COLLATE TDT";
		if (NotNull && Seed == null) s += " NOT NULL";
		if (Dflt != null) s += " DEFAULT " + Dflt;
		if (Type.L > 0 && Type.B is "nvarchar" or "varchar" or "nchar" or "char" or "varbinary" or "binary") s += $" CONSTRAINT \"__len\" CHECK(length({T.Q(Name)}) <= {Type.L})";
		var range = Type.B switch { "tinyint" => "0 AND 255", "smallint" => "-32768 AND 32767", "int" => "-2147483648 AND 2147483647", _ => null };
		if (range != null) s += $" CONSTRAINT \"__{Type.B}\" CHECK(typeof({T.Q(Name)}) <> 'integer' OR {T.Q(Name)} BETWEEN {range})";
		return s;
	}
}

sealed class Ddl
{
	readonly Session s; readonly sqlite3 db;
	public Ddl(Session s) { this.s = s; db = s.H; }

	void X(string sql, params object[] a) => Lite.Exec(db, sql, a);
	static SqlErr Syntax(List<T> t, int i) => new(102, $"Incorrect syntax near '{(i < t.Count ? t[i].V : t.Count > 0 ? t[^1].V : "")}'.");
	static string Hex() => Guid.NewGuid().ToString("N")[..16].ToUpperInvariant();

	/// <summary>Runs DDL steps under a savepoint, so a failed step leaves nothing behind.</summary>
	void Atomic(Action a)
	{
		X("SAVEPOINT ddl");
		try { a(); X("RELEASE ddl"); }
		catch { X("ROLLBACK TO ddl; RELEASE ddl"); throw; }
		finally { Interlocked.Increment(ref Dbs.DdlVer); }
	}

	public static List<(int a, int b)> Commas(List<T> t, int a, int b)
	{
		var r = new List<(int, int)>(); int st = a;
		for (int i = a, d = 0; i < b; i++)
		{
			if (t[i].Op("(")) d++; else if (t[i].Op(")")) d--;
			else if (d == 0 && t[i].Op(",")) { if (i > st) r.Add((st, i)); st = i + 1; }
		}
		if (b > st) r.Add((st, b));
		return r;
	}

	static List<string> Names(List<T> t, int open) =>
		t.Skip(open + 1).Take(Tsql.Match(t, open) - open - 1).Where(x => x.Name && !x.Is("ASC", "DESC")).Select(x => x.V).ToList();

	sealed class Spec
	{
		public List<ColDef> Cols = new(); public string PkName; public List<string> Pk; public List<List<string>> Uniques = new();
		public List<(string name, string col, List<T> expr)> DfFor = new();
	}

	/// <summary>One element of a CREATE TABLE body or of ALTER TABLE ADD.</summary>
	void Element(List<T> t, int a, int b, string table, Spec sp)
	{
		string cname = null; int i = a;
		if (t[i].Is("CONSTRAINT")) { cname = t[i + 1].V; i += 2; }
		if (t[i].Is("PRIMARY")) { sp.PkName = cname; int o = t.FindIndex(i, x => x.Op("(")); sp.Pk = Names(t, o); return; }
		if (t[i].Is("UNIQUE")) { int o = t.FindIndex(i, x => x.Op("(")); sp.Uniques.Add(Names(t, o)); return; }
		// Table-level FOREIGN KEY and CHECK constraints are read past and dropped. SQL Server
		// would reject rows that break them.
		if (t[i].Is("FOREIGN", "CHECK")) return;
		if (t[i].Is("DEFAULT")) { int f = t.FindIndex(i, x => x.Is("FOR")); sp.DfFor.Add((cname, t[f + 1].V, t.GetRange(i + 1, f - i - 1))); return; }
		if (cname != null) throw Syntax(t, i);
		var c = new ColDef { Name = t[i].V }; i++;
		if (i >= b || !t[i].Name) throw Syntax(t, i);
		var type = t[i].V; i++;
		if (i < b && t[i].Is("PRECISION", "VARYING")) { type += " " + t[i].V; i++; }
		if (i < b && t[i].Op("(")) { int e = Tsql.Match(t, i); type += "(" + string.Concat(t.GetRange(i + 1, e - i - 1).Select(x => x.V)) + ")"; i = e + 1; }
		c.Type = TT.Of(type);
		string pending = null;
		while (i < b)
		{
			var x = t[i];
			// The named collation is dropped, and ColDef.Sql always gives string columns TCI. SQL
			// Server would use the collation written here.
			if (x.Is("COLLATE")) i += 2;
			else if (x.Is("NOT") && i + 1 < b && t[i + 1].Is("NULL")) { c.NotNull = true; i += 2; }
			else if (x.Is("NULL", "CLUSTERED", "NONCLUSTERED", "ROWGUIDCOL", "SPARSE", "FILESTREAM")) i++;
			else if (x.Is("IDENTITY"))
			{
				c.Seed = 1; c.Incr = 1; c.NotNull = true; i++;
				if (i < b && t[i].Op("("))
				{
					int e = Tsql.Match(t, i);
					var nums = Commas(t, i + 1, e).Select(r => long.Parse(string.Concat(t.GetRange(r.a, r.b - r.a).Select(v => v.V)))).ToList();
					c.Seed = nums[0]; if (nums.Count > 1) c.Incr = nums[1]; i = e + 1;
				}
			}
			else if (x.Is("PRIMARY") && i + 1 < b && t[i + 1].Is("KEY")) { c.Pk = true; c.NotNull = true; sp.PkName = pending ?? sp.PkName; sp.Pk = new() { c.Name }; i += 2; }
			else if (x.Is("UNIQUE")) { c.Unique = true; i++; }
			else if (x.Is("CONSTRAINT")) { pending = t[i + 1].V; i += 2; }
			else if (x.Is("REFERENCES")) { i += 2; if (i < b && t[i].Op("(")) i = Tsql.Match(t, i) + 1; while (i + 1 < b && t[i].Is("ON")) i += t[i + 2].Is("NO", "SET") ? 4 : 3; }
			else if (x.Is("CHECK")) i = Tsql.Match(t, i + 1) + 1;
			else if (x.Is("DEFAULT"))
			{
				int j = i + 1, e = j;
				if (t[j].Op("(")) e = Tsql.Match(t, j);
				else if (t[j].Op("-") || t[j].Op("+")) e = j + 1;
				else if (t[j].K == K.W && j + 1 < b && t[j + 1].Op("(")) e = Tsql.Match(t, j + 1);
				SetDefault(c, t.GetRange(j, e - j + 1), pending ?? $"DF__{Cut(table, 9)}__{Cut(c.Name, 5)}__{Hex()}");
				pending = null; i = e + 1;
			}
			else throw Syntax(t, i);
		}
		sp.Cols.Add(c);
	}

	static string Cut(string x, int n) => x.Length > n ? x[..n] : x;

	void SetDefault(ColDef c, List<T> e, string name)
	{
		c.Dflt = "(" + new Tr(s).Scope(e, 0, e.Count) + ")";
		c.DfText = "(" + string.Concat(e.Select(x => x.K == K.Id ? "[" + x.V + "]" : x.Sql)) + ")";
		c.DfName = name;
		c.Const = !e.Any(x => x.K == K.W && !x.Is("NULL"));
	}

	public void CreateTable(List<T> t)
	{
		if (t.Count < 4 || !t[2].Name || !t[3].Op("(")) throw Syntax(t, 3);
		string name = t[2].V; int close = Tsql.Match(t, 3);
		var sp = new Spec();
		foreach (var (a, b) in Commas(t, 4, close)) Element(t, a, b, name, sp);
		if (sp.Pk != null) foreach (var c in sp.Cols.Where(c => sp.Pk.Contains(c.Name, IC))) c.NotNull = true;
		Atomic(() =>
		{
			X($"CREATE TABLE {T.Q(name)} ({string.Join(", ", sp.Cols.Select(c => c.Sql()))})");
			Finish(name, sp, true);
		});
	}

	/// <summary>Keys, identity counters and default-constraint names of new columns.</summary>
	void Finish(string table, Spec sp, bool fresh)
	{
		foreach (var d in sp.DfFor) SetDefaultFor(table, d.col, d.expr, d.name ?? $"DF__{Cut(table, 9)}__{Cut(d.col, 5)}__{Hex()}");
		if (sp.Pk != null)
		{
			var tb = Dbs.Load(db, null, table);
			if (tb.PkName != null) throw new SqlErr(1779, $"Table '{table}' already has a primary key defined on it.");
			foreach (var k in sp.Pk)
			{
				var c = tb.Find(k) ?? throw new SqlErr(1911, $"Column name '{k}' does not exist in the target table or view.");
				if (!c.NotNull && !sp.Cols.Any(x => x.NotNull && x.Name.Eq(k))) throw new SqlErr(8111, $"Cannot define PRIMARY KEY constraint on nullable column in table '{table}'.");
			}
			var pkName = sp.PkName ?? $"PK__{Cut(table, 8)}__{Hex()}"; var idx = "__pk_" + Hex();
			try { X($"CREATE UNIQUE INDEX {T.Q(idx)} ON {T.Q(table)} ({string.Join(", ", sp.Pk.Select(T.Q))})"); }
			catch (SqlErr e) when (e.Message.Contains("UNIQUE")) { throw new SqlErr(1505, $"The CREATE UNIQUE INDEX statement terminated because a duplicate key was found for the object name 'dbo.{table}' and the index name '{pkName}'."); }
			X("INSERT INTO __meta(kind, tbl, col, name, val) VALUES('pk', ?1, ?2, ?3, ?4)", table, string.Join(",", sp.Pk), pkName, idx);
		}
		foreach (var u in sp.Uniques.Concat(sp.Cols.Where(c => c.Unique).Select(c => new List<string> { c.Name })))
			X($"CREATE UNIQUE INDEX {T.Q("__uq_" + Hex())} ON {T.Q(table)} ({string.Join(", ", u.Select(T.Q))})");
		foreach (var c in sp.Cols)
		{
			if (c.DfName != null) X("INSERT INTO __meta(kind, tbl, col, name, val) VALUES('df', ?1, ?2, ?3, ?4)", table, c.Name, c.DfName, c.DfText);
			if (c.Seed != null)
			{
				X("INSERT INTO __ident(tbl, col, next, incr, seed) VALUES(?1, ?2, ?3, ?4, ?3)", table, c.Name, c.Seed, c.Incr);
				c.IdentId = (long)Lite.Scalar(db, "SELECT last_insert_rowid()");
				if (!fresh)
				{
					X($"UPDATE {T.Q(table)} SET {T.Q(c.Name)} = ?1 + ?2 * (SELECT count(*) FROM {T.Q(table)} t2 WHERE t2.rowid < {T.Q(table)}.rowid)", c.Seed, c.Incr);
					X($"UPDATE __ident SET next = next + incr * (SELECT count(*) FROM {T.Q(table)}) WHERE id = ?1", c.IdentId);
				}
				Trigger(table, c);
			}
		}
	}

	void Trigger(string table, ColDef c)
	{
		var id = c.IdentId; string q = T.Q(table), col = T.Q(c.Name);
		X($"CREATE TRIGGER {T.Q("__id_" + Hex())} AFTER INSERT ON {q} FOR EACH ROW WHEN NEW.{col} IS NULL BEGIN " +
		  $"UPDATE {q} SET {col} = (SELECT next FROM __ident WHERE id = {id}) WHERE rowid = NEW.rowid; " +
		  $"UPDATE __ident SET next = next + incr WHERE id = {id}; SELECT tsetident(next - incr) FROM __ident WHERE id = {id}; END");
	}

	Tbl Need(string name) => Dbs.Load(db, null, name) ?? throw new SqlErr(4902, $"Cannot find the object \"{name}\" because it does not exist or you do not have permissions.");

	public void Alter(List<T> t)
	{
		if (t.Count < 4 || !t[2].Name) throw Syntax(t, 2);
		var tb = Need(t[2].V); string tn = tb.Name; int i = 3;
		if (t[i].Is("WITH")) i += 2;
		// ALTER TABLE CHECK/NOCHECK CONSTRAINT and ENABLE/DISABLE TRIGGER are accepted and change
		// nothing. SQL Server would switch constraint checking or the triggers on or off.
		if (t[i].Is("NOCHECK", "CHECK", "ENABLE", "DISABLE")) return;
		if (t[i].Is("ADD"))
		{
			int end = t.Count; bool withValues = false;
			if (end - 2 > i && t[end - 2].Is("WITH") && t[end - 1].Is("VALUES")) { withValues = true; end -= 2; }
			var sp = new Spec();
			foreach (var (a, b) in Commas(t, i + 1, end)) Element(t, a, b, tn, sp);
			Atomic(() =>
			{
				foreach (var c in sp.Cols)
				{
					if (tb.Find(c.Name) != null) throw new SqlErr(2705, $"Column names in each table must be unique. Column name '{c.Name}' in table '{tn}' is specified more than once.");
					bool rows = Lite.Scalar(db, $"SELECT count(*) FROM {T.Q(tn)}") is long n && n > 0;
					if (c.NotNull && c.Dflt == null && c.Seed == null && rows)
						throw new SqlErr(4901, $"ALTER TABLE only allows columns to be added that can contain nulls, or have a DEFAULT definition specified, or the column being added is an identity or timestamp column, or alternatively if none of the previous conditions are satisfied the table must be empty to allow addition of this column. Column '{c.Name}' cannot be added to non-empty table '{tn}' because it does not satisfy these conditions.");
					if (c.Const && !(c.NotNull && c.Dflt == null) && c.Seed == null) X($"ALTER TABLE {T.Q(tn)} ADD COLUMN {c.Sql()}");
					else Rebuild(tn, d => d.Add(c));
					if (!withValues && !c.NotNull && c.Dflt != null && rows) X($"UPDATE {T.Q(tn)} SET {T.Q(c.Name)} = NULL");
				}
				Finish(tn, sp, false);
			});
		}
		else if (t[i].Is("DROP"))
		{
			bool col = t[i + 1].Is("COLUMN"); int j = i + (t[i + 1].Is("COLUMN", "CONSTRAINT") ? 2 : 1);
			if (j < t.Count && t[j].Is("IF") && t[j + 1].Is("EXISTS")) j += 2;
			Atomic(() =>
			{
				foreach (var (a, _) in Commas(t, j, t.Count))
				{
					if (col) DropColumn(tb, t[a].V); else DropConstraint(tn, t[a].V);
					tb = Need(tn);
				}
			});
		}
		else if (t[i].Is("ALTER") && t[i + 1].Is("COLUMN"))
		{
			var sp = new Spec(); Element(t, i + 2, t.Count, tn, sp);
			var nc = sp.Cols[0]; var old = tb.Find(nc.Name) ?? throw new SqlErr(4924, $"ALTER TABLE ALTER COLUMN failed because column '{nc.Name}' does not exist in table '{tn}'.");
			Atomic(() => Rebuild(tn, defs => { var d = defs.Find(x => x.Name.Eq(nc.Name)); d.Type = nc.Type; d.NotNull = nc.NotNull || d.Seed != null; }));
		}
		else throw Syntax(t, i);
	}

	void DropColumn(Tbl tb, string name)
	{
		var c = tb.Find(name) ?? throw new SqlErr(4924, $"ALTER TABLE DROP COLUMN failed because column '{name}' does not exist in table '{tb.Name}'.");
		var dep = Lite.Scalar(db, "SELECT name FROM __meta WHERE kind IN ('df','pk') AND tbl = ?1 AND (col = ?2 OR ',' || col || ',' LIKE '%,' || ?2 || ',%')", tb.Name, c.Name);
		if (dep != null) throw new SqlErr(5074, $"The object '{dep}' is dependent on column '{c.Name}'.");
		if (c.Ident)
		{
			foreach (var r in Lite.Rows(db, "SELECT name FROM sqlite_master WHERE type = 'trigger' AND tbl_name = ?1 AND name LIKE '\\_\\_id\\_%' ESCAPE '\\'", tb.Name)) X($"DROP TRIGGER {T.Q((string)r[0])}");
			X("DELETE FROM __ident WHERE tbl = ?1", tb.Name);
		}
		try { X($"ALTER TABLE {T.Q(tb.Name)} DROP COLUMN {T.Q(c.Name)}"); }
		catch (SqlErr) { throw new SqlErr(4922, $"ALTER TABLE DROP COLUMN {c.Name} failed because one or more objects access this column."); }
	}

	void DropConstraint(string tn, string name)
	{
		var m = Lite.Rows(db, "SELECT kind, col, val FROM __meta WHERE tbl = ?1 AND name = ?2 AND kind IN ('pk','df')", tn, name);
		if (m.Count == 0) throw new SqlErr(3728, $"'{name}' is not a constraint.");
		if ((string)m[0][0] == "pk") X($"DROP INDEX {T.Q((string)m[0][2])}");
		else Rebuild(tn, defs => defs.Find(d => d.Name.Eq((string)m[0][1])).Dflt = null);
		X("DELETE FROM __meta WHERE tbl = ?1 AND name = ?2", tn, name);
	}

	void SetDefaultFor(string tn, string col, List<T> expr, string name)
	{
		if (Lite.Scalar(db, "SELECT count(*) FROM __meta WHERE kind = 'df' AND tbl = ?1 AND col = ?2", tn, col) is long n && n > 0)
			throw new SqlErr(1781, "Column already has a DEFAULT bound to it.");
		Rebuild(tn, defs =>
		{
			var d = defs.Find(x => x.Name.Eq(col)) ?? throw new SqlErr(1752, $"Column '{col}' in table '{tn}' is invalid for creating a default constraint.");
			SetDefault(d, expr, name);
		});
		var dd = new ColDef(); SetDefault(dd, expr, name);
		X("INSERT INTO __meta(kind, tbl, col, name, val) VALUES('df', ?1, ?2, ?3, ?4)", tn, col, name, dd.DfText);
	}

	/// <summary>SQLite cannot change a column in place: the table is made anew and its rows copied.</summary>
	void Rebuild(string tn, Action<List<ColDef>> change)
	{
		var ids = Lite.Rows(db, "SELECT col, id, seed, incr FROM __ident WHERE tbl = ?1", tn);
		var defs = Lite.Rows(db, $"PRAGMA table_info({T.Q(tn)})").Select(r => new ColDef
		{
			Name = (string)r[1], OldName = (string)r[1], Type = TT.Of(r[2] as string ?? ""), NotNull = (long)r[3] == 1, Dflt = r[4] is string df ? "(" + df + ")" : null
		}).ToList();
		foreach (var r in ids)
		{
			var d = defs.Find(x => x.Name.Eq((string)r[0]));
			if (d != null) { d.IdentId = (long)r[1]; d.Seed = (long)r[2]; d.Incr = (long)r[3]; d.NotNull = true; }
		}
		change(defs);
		var idx = Lite.Rows(db, "SELECT sql FROM sqlite_master WHERE type = 'index' AND tbl_name = ?1 AND sql IS NOT NULL", tn).Select(r => (string)r[0]).ToList();
		var keep = defs.Where(d => d.OldName != null).ToList();
		X($"CREATE TABLE \"__rebuild\" ({string.Join(", ", defs.Select(d => d.Sql()))})");
		try { X($"INSERT INTO \"__rebuild\" ({string.Join(", ", keep.Select(d => T.Q(d.Name)))}) SELECT {string.Join(", ", keep.Select(d => T.Q(d.OldName)))} FROM {T.Q(tn)}"); }
		catch (SqlErr e) when (e.Message.Contains("NOT NULL")) { throw new SqlErr(515, $"Cannot insert the value NULL into column '{e.Message.Split('.').Last()}', table '{s.Db}.dbo.{tn}'; column does not allow nulls. UPDATE fails."); }
		X($"DROP TABLE {T.Q(tn)}");
		X($"ALTER TABLE \"__rebuild\" RENAME TO {T.Q(tn)}");
		foreach (var sql in idx) X(sql);
		foreach (var d in defs.Where(d => d.IdentId != null)) Trigger(tn, d);
	}

	public void DropTable(List<T> t)
	{
		int i = 2; bool ifExists = false;
		if (t[i].Is("IF") && t[i + 1].Is("EXISTS")) { ifExists = true; i += 2; }
		Atomic(() =>
		{
			foreach (var (a, _) in Commas(t, i, t.Count))
			{
				var tb = Dbs.Load(db, null, t[a].V);
				if (tb == null) { if (ifExists) continue; throw new SqlErr(3701, $"Cannot drop the table '{t[a].V}', because it does not exist or you do not have permission."); }
				X($"DROP TABLE {T.Q(tb.Name)}");
				X("DELETE FROM __meta WHERE tbl = ?1 AND kind IN ('pk','df')", tb.Name);
				X("DELETE FROM __ident WHERE tbl = ?1", tb.Name);
			}
		});
	}

	/// <summary>CREATE/ALTER PROCEDURE and FUNCTION are kept as text in __meta; Proc.cs runs them when called.</summary>
	public void Module(List<T> t, string text)
	{
		int i = t[1].Is("OR") ? 3 : 1; bool alter = i == 3 || t[0].Is("ALTER");
		// Only procedures and functions are kept. CREATE or ALTER of any other module kind, such
		// as a view or trigger, ends in error 50000, although SQL Server supports those kinds.
		var kind = t[i].Is("FUNCTION") ? "func" : t[i].Is("PROC", "PROCEDURE") ? "proc" : throw new SqlErr(50000, $"CREATE {t[i].V.ToUpperInvariant()} is not supported by this server.");
		var name = t[i + 1].V;
		Atomic(() =>
		{
			bool exists = Dbs.Load(db, null, name) != null || Lite.Scalar(db, "SELECT count(*) FROM __meta WHERE name = ?1 AND kind IN ('proc','func')", name) is long n && n > 0;
			// A plain ALTER of a procedure or function that does not exist creates it here, where
			// SQL Server fails the ALTER. The text is only stored, so a syntax error in the body
			// shows on the first call instead of at CREATE as in SQL Server.
			if (exists && !alter) throw new SqlErr(2714, $"There is already an object named '{name}' in the database.");
			X("DELETE FROM __meta WHERE name = ?1 AND kind = ?2", name, kind);
			X("INSERT INTO __meta(kind, name, val) VALUES(?1, ?2, ?3)", kind, name, text);
		});
	}

	public void DropModule(List<T> t)
	{
		int i = t[2].Is("IF") ? 4 : 2;
		Atomic(() =>
		{
			X("DELETE FROM __meta WHERE name = ?1 AND kind = ?2", t[i].V, t[1].Is("FUNCTION") ? "func" : "proc");
			if (raw.sqlite3_changes(db) == 0 && i == 2) throw new SqlErr(3701, $"Cannot drop the {t[1].V.ToLowerInvariant()} '{t[i].V}', because it does not exist or you do not have permission.");
		});
	}

	/// <summary>sp_rename 'table.column', 'new' or sp_rename 'table', 'new'.</summary>
	public void Rename(string obj, string nw, string type)
	{
		obj = obj.Replace("[", "").Replace("]", ""); nw = nw.Replace("[", "").Replace("]", "");
		obj = obj.NoDbo();
		int dot = obj.LastIndexOf('.');
		Atomic(() =>
		{
			if (dot > 0 || "column".Eq(type))
			{
				var tb = Need(obj[..dot]); var c = tb.Find(obj[(dot + 1)..]) ?? throw new SqlErr(15248, "Either the parameter @objname is ambiguous or the claimed @objtype (COLUMN) is wrong.");
				X($"ALTER TABLE {T.Q(tb.Name)} RENAME COLUMN {T.Q(c.Name)} TO {T.Q(nw)}");
				X("UPDATE __meta SET col = ?3 WHERE tbl = ?1 AND col = ?2", tb.Name, c.Name, nw);
				foreach (var r in Lite.Rows(db, "SELECT rowid, col FROM __meta WHERE tbl = ?1 AND kind = 'pk'", tb.Name))
					X("UPDATE __meta SET col = ?2 WHERE rowid = ?1", r[0], string.Join(",", ((string)r[1]).Split(',').Select(k => k.Eq(c.Name) ? nw : k)));
				X("UPDATE __ident SET col = ?3 WHERE tbl = ?1 AND col = ?2", tb.Name, c.Name, nw);
			}
			else
			{
				var tb = Need(obj);
				X($"ALTER TABLE {T.Q(tb.Name)} RENAME TO {T.Q(nw)}");
				X("UPDATE __meta SET tbl = ?2 WHERE tbl = ?1", tb.Name, nw);
				X("UPDATE __ident SET tbl = ?2 WHERE tbl = ?1", tb.Name, nw);
			}
		});
	}
}
