// Stand-in for Microsoft SQL Server written for this project: T-SQL tokens, statement splitting,
// translation of statements to SQLite and the SQL Server types of result columns.
global using static SqlServer.U;
using System.Text;

namespace SqlServer;

static class U
{
	public static bool Eq(this string a, string b) => string.Equals(a, b, StringComparison.OrdinalIgnoreCase);
	public static string NoDbo(this string n) => n.StartsWith("dbo.", StringComparison.OrdinalIgnoreCase) ? n[4..] : n;
	public static readonly StringComparer IC = StringComparer.OrdinalIgnoreCase;
}

enum K { W, Id, Str, NStr, Num, Par, Op, Bin, Raw }

sealed class T
{
	public K K; public string V; public int P;
	public T(K k, string v, int p = 0) { K = k; V = v; P = p; }
	public bool Is(params string[] ws) { if (K != K.W) return false; foreach (var w in ws) if (V.Eq(w)) return true; return false; }
	public bool Op(string o) => K == K.Op && V == o;
	public bool Name => K == K.W || K == K.Id;
	public string Sql => K switch { K.Id => Q(V), K.Str or K.NStr => "'" + V.Replace("'", "''") + "'", K.Bin => "X'" + V + "'", K.Par => V.ToLowerInvariant(), _ => V };
	public static string Q(string n) => "\"" + n.Replace("\"", "\"\"") + "\"";
}

/// <summary>A SQL Server type: base name, length in characters or bytes (-1 = max), precision and scale.</summary>
sealed class TT
{
	public string B; public int L, P, S;
	static readonly string[] Num = { "bit", "tinyint", "smallint", "int", "bigint", "smallmoney", "money", "decimal", "numeric", "real", "float" };
	public static TT Of(string d)
	{
		d = d.Replace("[", "").Replace("]", "").Trim().ToLowerInvariant();
		int i = d.IndexOf('(');
		var t = new TT { B = string.Join(" ", (i < 0 ? d : d[..i]).Split(' ', StringSplitOptions.RemoveEmptyEntries)) };
		if (i >= 0)
		{
			var a = d[(i + 1)..d.IndexOf(')', i)].Split(',');
			if (a[0].Trim() is "max" or "-1") t.L = -1; else { int.TryParse(a[0], out t.L); t.P = t.L; }
			if (a.Length > 1) int.TryParse(a[1], out t.S);
		}
		switch (t.B)
		{
			case "integer": t.B = "int"; break;
			case "double precision": t.B = "float"; break;
			case "sysname": t.B = "nvarchar"; t.L = 128; break;
			case "timestamp": case "rowversion": t.B = "binary"; t.L = 8; break;
			case "float": if (i >= 0 && t.L <= 24) t.B = "real"; break;
			case "character": t.B = "char"; break;
		}
		if (t.B is "decimal" or "numeric" && t.P == 0) t.P = 18;
		if (i < 0 && t.B is "nvarchar" or "varchar" or "nchar" or "char" or "binary" or "varbinary") t.L = 1;
		return t;
	}
	public bool Str => B is "nvarchar" or "varchar" or "nchar" or "char" or "ntext" or "text" or "sysname" or "uniqueidentifier";
	public bool Uni => B is "nvarchar" or "nchar" or "ntext";
	public int Rank => Array.IndexOf(Num, B);
	public string Decl => L == 0 && P == 0 ? B : B is "decimal" or "numeric" ? $"{B}({P},{S})" : $"{B}({L})";
	public override string ToString() => Decl.Replace("(-1)", "(max)");
}

static class Tsql
{
	public static List<T> Lex(string s)
	{
		var r = new List<T>(); int i = 0, n = s.Length;
		while (i < n)
		{
			char c = s[i]; int p = i;
			if (char.IsWhiteSpace(c)) { i++; continue; }
			if (c == '-' && i + 1 < n && s[i + 1] == '-') { while (i < n && s[i] != '\n') i++; continue; }
			if (c == '/' && i + 1 < n && s[i + 1] == '*')
			{
				int d = 0;
				do
				{
					if (s[i] == '/' && i + 1 < n && s[i + 1] == '*') { d++; i += 2; }
					else if (s[i] == '*' && i + 1 < n && s[i + 1] == '/') { d--; i += 2; }
					else i++;
				} while (d > 0 && i < n);
				continue;
			}
			if ((c == 'N' || c == 'n') && i + 1 < n && s[i + 1] == '\'') { i++; r.Add(new T(K.NStr, Quoted(s, ref i, '\''), p)); continue; }
			if (c == '\'') { r.Add(new T(K.Str, Quoted(s, ref i, '\''), p)); continue; }
			if (c == '[') { r.Add(new T(K.Id, Quoted(s, ref i, ']'), p)); continue; }
			if (c == '"') { r.Add(new T(K.Id, Quoted(s, ref i, '"'), p)); continue; }
			if (c == '0' && i + 1 < n && (s[i + 1] | 32) == 'x')
			{
				int j = i + 2; while (j < n && Uri.IsHexDigit(s[j])) j++;
				r.Add(new T(K.Bin, s[(i + 2)..j], p)); i = j; continue;
			}
			if (char.IsDigit(c) || (c == '.' && i + 1 < n && char.IsDigit(s[i + 1])))
			{
				int j = i; while (j < n && (char.IsDigit(s[j]) || s[j] == '.')) j++;
				if (j + 1 < n && (s[j] | 32) == 'e' && (char.IsDigit(s[j + 1]) || (j + 2 < n && s[j + 1] is '+' or '-' && char.IsDigit(s[j + 2]))))
				{ j += 2; while (j < n && char.IsDigit(s[j])) j++; }
				r.Add(new T(K.Num, s[i..j], p)); i = j; continue;
			}
			if (char.IsLetter(c) || c is '_' or '#' or '@')
			{
				int j = i + 1; while (j < n && (char.IsLetterOrDigit(s[j]) || s[j] is '_' or '@' or '#' or '$')) j++;
				r.Add(new T(c == '@' ? K.Par : K.W, s[i..j], p)); i = j; continue;
			}
			var two = i + 1 < n ? s.Substring(i, 2) : "";
			if (two is "<=" or ">=" or "<>" or "!=" or "!<" or "!>") { r.Add(new T(K.Op, two, p)); i += 2; continue; }
			r.Add(new T(K.Op, c.ToString(), p)); i++;
		}
		return r;
	}

	static string Quoted(string s, ref int i, char close)
	{
		var sb = new StringBuilder(); i++;
		while (i < s.Length)
		{
			if (s[i] == close) { if (i + 1 < s.Length && s[i + 1] == close) { sb.Append(close); i += 2; continue; } i++; return sb.ToString(); }
			sb.Append(s[i++]);
		}
		throw new SqlErr(105, "Unclosed quotation mark after the character string '" + sb + "'.");
	}

	public static int Match(List<T> t, int i)
	{
		for (int d = 0; i < t.Count; i++)
		{
			if (t[i].Op("(")) d++;
			else if (t[i].Op(")") && --d == 0) return i;
		}
		throw new SqlErr(102, "Incorrect syntax near '('.");
	}

	public static readonly HashSet<string> Starters = new(IC) {
		"SELECT","INSERT","UPDATE","DELETE","CREATE","ALTER","DROP","SET","DECLARE","BEGIN","COMMIT","ROLLBACK","EXEC","EXECUTE",
		"IF","WHILE","PRINT","TRUNCATE","USE","RETURN","SAVE","GRANT","RAISERROR","MERGE","DBCC","CHECKPOINT" };

	public static bool IsModule(List<T> t, int i)
	{
		if (!t[i].Is("CREATE", "ALTER")) return false;
		int j = i + 1;
		if (j + 1 < t.Count && t[j].Is("OR") && t[j + 1].Is("ALTER")) j += 2;
		return j < t.Count && t[j].Is("PROC", "PROCEDURE", "FUNCTION", "TRIGGER", "VIEW");
	}

	/// <summary>Splits a batch into statements at ';' and at keywords that start a statement.</summary>
	public static List<List<T>> Split(List<T> t)
	{
		var r = new List<List<T>>(); var cur = new List<T>(); int depth = 0;
		for (int i = 0; i < t.Count; i++)
		{
			var x = t[i];
			if (cur.Count == 0 && IsModule(t, i)) { cur.AddRange(t.Skip(i)); break; }
			if (x.Op("(")) depth++; else if (x.Op(")")) depth--;
			if (depth == 0 && x.Op(";")) { if (cur.Count > 0) r.Add(cur); cur = new(); continue; }
			if (depth == 0 && cur.Count > 0 && x.K == K.W && Starters.Contains(x.V) && NewStmt(cur, t, i)) { r.Add(cur); cur = new(); }
			cur.Add(x);
		}
		if (cur.Count > 0) r.Add(cur);
		return r;
	}

	public static bool NewStmt(List<T> cur, List<T> t, int i)
	{
		T x = t[i], prev = cur[^1], nx = i + 1 < t.Count ? t[i + 1] : null, first = cur[0];
		if (first.Is("SET")) return true;
		if (prev.Is("UNION", "ALL", "EXCEPT", "INTERSECT", "FOR", "ON", "AFTER", "OF", "AS", "OR")) return false;
		if (x.Is("SELECT", "EXEC", "EXECUTE") && first.Is("INSERT") && !cur.Any(v => v.Is("VALUES", "SELECT"))) return false;
		if (first.Is("WITH") && prev.Op(")") && x.Is("SELECT", "INSERT", "UPDATE", "DELETE")) return false;
		if (x.Is("SET") && first.Is("UPDATE") && !cur.Skip(1).Any(v => v.Is("SET"))) return false;
		if (x.Is("ALTER", "DROP") && nx != null && nx.Is("COLUMN", "CONSTRAINT")) return false;
		return true;
	}

	static readonly HashSet<string> Stop = new(IC) {
		"SELECT","FROM","WHERE","AND","OR","NOT","IS","IN","LIKE","BETWEEN","ESCAPE","AS","ON","JOIN","INNER","LEFT","RIGHT","OUTER",
		"CROSS","FULL","GROUP","ORDER","BY","HAVING","UNION","ALL","DISTINCT","TOP","INTO","VALUES","SET","UPDATE","DELETE","INSERT",
		"WHEN","THEN","ELSE","END","CASE","ASC","DESC","LIMIT","OFFSET","EXISTS","WITH","PERCENT","TIES","OVER","PARTITION","EXCEPT",
		"INTERSECT","GLOB","COLLATE","DEFAULT","OUTPUT","USING","FOR" };

	public static bool IsStop(string w) => Stop.Contains(w);
}

/// <summary>Translates one T-SQL statement (tokens) to SQLite text for a session.</summary>
sealed class Tr
{
	readonly Session s;
	public Tr(Session s) { this.s = s; }

	static readonly HashSet<string> Hints = new(IC) {
		"NOLOCK","READUNCOMMITTED","UPDLOCK","ROWLOCK","HOLDLOCK","READPAST","TABLOCK","TABLOCKX","XLOCK","PAGLOCK","NOWAIT",
		"SERIALIZABLE","READCOMMITTED","REPEATABLEREAD","INDEX","FORCESEEK" };

	string Master()
	{
		if (s.Db.Eq("master")) return "";
		s.Attach("master"); return "\"master\".";
	}

	/// <summary>Names, table hints, COLLATE and the T-SQL short forms of DELETE and INSERT.</summary>
	public List<T> Norm(List<T> t)
	{
		var o = new List<T>();
		for (int i = 0; i < t.Count; i++)
		{
			var x = t[i];
			if (x.Name && i + 1 < t.Count && t[i + 1].Op(".") && (o.Count == 0 || !o[^1].Op(".")))
			{
				var parts = new List<T> { x }; int j = i;
				while (j + 1 < t.Count && t[j + 1].Op("."))
				{
					j++;
					if (j + 1 < t.Count && (t[j + 1].Name || t[j + 1].Op("*"))) parts.Add(t[++j]);
					else parts.Add(new T(K.W, ""));
				}
				string db = null;
				if (parts.Count >= 3 && (parts[1].V == "" || parts[1].V.Eq("dbo")))
				{ db = parts[0].V; parts.RemoveRange(0, 2); }
				else if (parts[0].V.Eq("dbo")) parts.RemoveAt(0);
				if (parts.Count >= 2 && parts[0].V.Eq("sys") && Dbs.SysView(parts[1].V, false, Master) is string sv)
				{ o.Add(new T(K.Raw, sv)); i = j; continue; }
				if (db != null && !db.Eq(s.Db))
				{
					s.Attach(db);
					o.Add(new T(K.Id, db)); o.Add(new T(K.Op, "."));
				}
				for (int k = 0; k < parts.Count; k++) { if (k > 0) o.Add(new T(K.Op, ".")); o.Add(parts[k]); }
				i = j; continue;
			}
			if (x.Name && (o.Count == 0 || !o[^1].Op(".")) && Dbs.SysView(x.V, true, Master) is string sv2) { o.Add(new T(K.Raw, sv2)); continue; }
			// Table hints are dropped entirely, so NOLOCK, UPDLOCK, HOLDLOCK and the others have
			// no locking effect here, unlike in SQL Server.
			if (x.Is("WITH") && i + 2 < t.Count && t[i + 1].Op("(") && t[i + 2].K == K.W && Hints.Contains(t[i + 2].V)) { i = Tsql.Match(t, i + 1); continue; }
			if (x.Op("(") && o.Count > 0 && o[^1].Name && i + 2 < t.Count && t[i + 1].K == K.W && Hints.Contains(t[i + 1].V) && t[i + 2].Op(")")) { i += 2; continue; }
			if (x.Is("COLLATE") && i + 1 < t.Count)
			{
				var c = t[++i].V.ToUpperInvariant();
				// Every collation name collapses to two behaviours: names containing _CS or BIN
				// compare as BINARY and all others go through TCI, so accent, kana and width
				// settings that SQL Server honours are ignored.
				o.Add(x); o.Add(new T(K.W, c.Contains("_CS") || c.Contains("BIN") ? "BINARY" : "TCI")); continue;
			}
			o.Add(x);
		}
		if (o.Count > 1 && o[0].Is("DELETE") && !o[1].Is("FROM", "TOP")) o.Insert(1, new T(K.W, "FROM"));
		if (o.Count > 1 && o[0].Is("INSERT") && !o[1].Is("INTO")) o.Insert(1, new T(K.W, "INTO"));
		return o;
	}

	const int OPD = 0, PLUS = 1, MINUS = 2, MUL = 3, STOP = 4, UN = 5;

	public string Dml(List<T> t) => Scope(t, 0, t.Count);

	/// <summary>One nesting level: functions, TOP to LIMIT, and '+' rewritten to tplus() so strings join.</summary>
	public string Scope(List<T> t, int a, int b)
	{
		var u = new List<(string s, int k)>(); string limit = null;
		int Prev() => u.Count == 0 ? STOP : u[^1].k;
		for (int i = a; i < b; i++)
		{
			var x = t[i];
			if (x.Op("(")) { int e = Tsql.Match(t, i); u.Add(("(" + Scope(t, i + 1, e) + ")", OPD)); i = e; continue; }
			if (x.Is("CASE")) { int e = MatchEnd(t, i, b); u.Add(("CASE " + Scope(t, i + 1, e) + " END", OPD)); i = e; continue; }
			if (x.Is("TOP") && i > a && t[i - 1].Is("SELECT", "DISTINCT", "ALL"))
			{
				if (t[i + 1].Op("(")) { int e = Tsql.Match(t, i + 1); limit = Scope(t, i + 2, e); i = e; } else limit = t[++i].Sql;
				// PERCENT and WITH TIES are skipped, so TOP 10 PERCENT yields LIMIT 10, ten rows,
				// and tied rows at the cut-off are not added, unlike in SQL Server.
				if (i + 1 < b && t[i + 1].Is("PERCENT")) i++;
				if (i + 2 < b && t[i + 1].Is("WITH") && t[i + 2].Is("TIES")) i += 2;
				continue;
			}
			if (x.K == K.W && i + 1 < b && t[i + 1].Op("(") && (!Tsql.IsStop(x.V) || x.Is("LEFT", "RIGHT")))
			{ int e = Tsql.Match(t, i + 1); u.Add((Func(x.V, t, i + 2, e), OPD)); i = e; continue; }
			if (x.Op(".") && u.Count > 0 && i + 1 < b) { u[^1] = (u[^1].s + "." + t[++i].Sql, OPD); continue; }
			if (x.Is("COLLATE") && u.Count > 0 && i + 1 < b) { u[^1] = (u[^1].s + " COLLATE " + t[++i].V, u[^1].k); continue; }
			if (x.K == K.Par && x.V.StartsWith("@@")) { u.Add((Global(x.V), OPD)); continue; }
			if (x.Op("+") || x.Op("-")) { u.Add((x.V, Prev() == OPD ? (x.V == "+" ? PLUS : MINUS) : UN)); continue; }
			if (x.Op("*")) { u.Add(("*", Prev() == OPD ? MUL : OPD)); continue; }
			if (x.Op("/") || x.Op("%")) { u.Add((x.V, MUL)); continue; }
			if (x.Op("~")) { u.Add((x.V, UN)); continue; }
			if (x.K == K.Op) { u.Add((x.V, STOP)); continue; }
			if (x.K == K.W && Tsql.IsStop(x.V)) { u.Add((x.V, STOP)); continue; }
			u.Add((x.Sql, OPD));
		}
		var sb = new List<string>();
		for (int i = 0; i < u.Count;)
		{
			if (u[i].k != OPD && u[i].k != UN) { sb.Add(u[i++].s); continue; }
			string acc = Term(u, ref i);
			while (i < u.Count && (u[i].k == PLUS || u[i].k == MINUS))
			{
				bool plus = u[i++].k == PLUS; string nx = Term(u, ref i);
				acc = plus ? "tplus(" + acc + "," + nx + ") COLLATE TCI" : acc + " - " + nx;
			}
			sb.Add(acc);
		}
		var r = string.Join(" ", sb);
		return limit == null ? r : r + " LIMIT " + limit;
	}

	static int MatchEnd(List<T> t, int i, int b)
	{
		for (int d = 0; i < b; i++)
		{
			if (t[i].Is("CASE")) d++;
			else if (t[i].Is("END") && --d == 0) return i;
		}
		throw new SqlErr(102, "Incorrect syntax near 'CASE'.");
	}

	static string Term(List<(string s, int k)> u, ref int i)
	{
		var p = new List<string>();
		while (true)
		{
			while (i < u.Count && u[i].k == UN) p.Add(u[i++].s);
			if (i < u.Count && u[i].k == OPD) p.Add(u[i++].s);
			if (i < u.Count && u[i].k == MUL) { p.Add(u[i++].s); continue; }
			return string.Join(" ", p);
		}
	}

	string Global(string v) => v.ToUpperInvariant() switch
	{
		"@@IDENTITY" => "tident()",
		"@@ROWCOUNT" => "trowcount()",
		"@@TRANCOUNT" => s.TranCount.ToString(),
		"@@ERROR" => s.LastErr.ToString(),
		"@@FETCH_STATUS" => s.Fetch.ToString(),
		"@@SPID" => s.Spid.ToString(),
		"@@VERSION" => "'Microsoft SQL Server 2019 (stand-in on SQLite)'",
		"@@SERVERNAME" => "'localhost'",
		_ => v.ToLowerInvariant()
	};

	int TopComma(List<T> t, int a, int e)
	{
		for (int i = a, d = 0; i < e; i++)
		{
			if (t[i].Op("(")) d++; else if (t[i].Op(")")) d--;
			else if (d == 0 && t[i].Op(",")) return i;
		}
		return e;
	}

	static string TypeText(List<T> t, int a, int e) => string.Concat(t.Skip(a).Take(e - a).Select(x => x.V + (x.K == K.W ? " " : ""))).Trim();

	/// <summary>CAST(x AS nvarchar) without a length means 30 characters.</summary>
	static string CastType(string ty) => !ty.Contains('(') && TT.Of(ty).B is "nvarchar" or "varchar" or "nchar" or "char" or "varbinary" or "binary" ? ty + "(30)" : ty;

	static string CastColl(string f, string type) => TT.Of(type) switch { { Str: true } => f + " COLLATE TCI", { B: "datetime" or "smalldatetime" or "date" } => f + " COLLATE TDT", _ => f };

	string Func(string name, List<T> t, int a, int e)
	{
		string Args() => Scope(t, a, e);
		switch (name.ToUpperInvariant())
		{
			case "ISNULL": return "ifnull(" + Args() + ")";
			case "LTRIM": case "RTRIM": case "UPPER": case "LOWER": case "REPLACE": case "TRIM": return name + "(" + Args() + ") COLLATE TCI";
			case "LEN": return "tlen(" + Args() + ")";
			case "CHARINDEX": return "tcharindex(" + Args() + ")";
			case "SUBSTRING": return "substr(" + Args() + ") COLLATE TCI";
			case "LEFT": return "tleft(" + Args() + ") COLLATE TCI";
			case "RIGHT": return "tright(" + Args() + ") COLLATE TCI";
			case "STR": return "tstr(" + Args() + ") COLLATE TCI";
			case "NEWID": return "tnewid()";
			case "COUNT_BIG": return "count(" + Args() + ")";
			// SYSDATETIME gives the same millisecond text as GETDATE here, whereas SQL Server
			// returns a datetime2 with more fractional digits.
			case "GETDATE": case "CURRENT_TIMESTAMP": case "SYSDATETIME": return "strftime('%Y-%m-%d %H:%M:%f','now','localtime')";
			case "GETUTCDATE": return "strftime('%Y-%m-%d %H:%M:%f','now')";
			// SCOPE_IDENTITY, IDENT_CURRENT and @@IDENTITY all become the same tident() call and
			// IDENT_CURRENT's table argument is dropped, while SQL Server distinguishes scope,
			// session and the named table for these.
			case "SCOPE_IDENTITY": case "IDENT_CURRENT": return "tident()";
			case "CEILING": return "ceil(" + Args() + ")";
			case "OBJECT_ID": return "tobjid(" + Args() + ")";
			case "DATALENGTH": return "tdatalength(" + Args() + ")";
			case "CAST":
				{
					int k = a, d = 0;
					for (; k < e; k++) { if (t[k].Op("(")) d++; else if (t[k].Op(")")) d--; else if (d == 0 && t[k].Is("AS")) break; }
					if (k >= e) throw new SqlErr(1035, "Incorrect syntax near 'CAST', expected 'AS'.");
					var ty = CastType(TypeText(t, k + 1, e));
					return CastColl("tcast(" + Scope(t, a, k) + ",'" + ty + "')", ty);
				}
			case "CONVERT":
				{
					// Only the span up to c2 is translated, so an optional third CONVERT argument,
					// the style, is skipped and has no effect here, unlike in SQL Server.
					int c1 = TopComma(t, a, e), c2 = TopComma(t, c1 + 1, e);
					var ty = CastType(TypeText(t, a, c1));
					return CastColl("tcast(" + Scope(t, c1 + 1, c2) + ",'" + ty + "')", ty);
				}
		}
		return name + "(" + Args() + ")";
	}
}

/// <summary>What a SELECT's list says: items, their names and the tables in its FROM.</summary>
sealed class SelInfo
{
	public List<(List<T> expr, string name)> Items = new();
	public List<(string alias, string table, string schema)> From = new();
	public int Stars;

	static readonly HashSet<string> FromEnd = new(IC) { "WHERE", "GROUP", "ORDER", "HAVING", "UNION", "EXCEPT", "INTERSECT", "OPTION", "FOR", "LIMIT" };
	static readonly HashSet<string> JoinW = new(IC) { "JOIN", "INNER", "LEFT", "RIGHT", "OUTER", "CROSS", "FULL", "ON" };

	public static SelInfo Parse(List<T> t, int i)
	{
		if (i >= t.Count || !t[i].Is("SELECT")) return null;
		var r = new SelInfo(); i++;
		if (i < t.Count && t[i].Is("DISTINCT", "ALL")) i++;
		if (i < t.Count && t[i].Is("TOP")) { i++; i = t[i].Op("(") ? Tsql.Match(t, i) + 1 : i + 1; if (i < t.Count && t[i].Is("PERCENT")) i++; }
		var cur = new List<T>(); int d = 0;
		for (; i < t.Count; i++)
		{
			var x = t[i];
			if (x.Op("(")) d++; else if (x.Op(")")) { if (--d < 0) break; }
			if (d == 0 && (x.Op(",") || x.Is("FROM", "INTO") || FromEnd.Contains(x.V) && x.K == K.W)) { r.AddItem(cur); cur = new(); if (!x.Op(",")) break; continue; }
			cur.Add(x);
		}
		if (cur.Count > 0) { r.AddItem(cur); cur = new(); }
		if (i < t.Count && t[i].Is("INTO")) { while (i < t.Count && !t[i].Is("FROM")) i++; }
		if (i < t.Count && t[i].Is("FROM"))
		{
			i++; bool expect = true;
			for (d = 0; i < t.Count; i++)
			{
				var x = t[i];
				if (x.Op("(")) { if (expect && d == 0) { i = Tsql.Match(t, i); expect = false; continue; } d++; continue; }
				if (x.Op(")")) { if (--d < 0) break; continue; }
				if (d > 0) continue;
				if (x.K == K.W && FromEnd.Contains(x.V)) break;
				if (x.Op(",") || x.Is("JOIN")) { expect = true; continue; }
				if (expect && (x.Name || x.K == K.Raw))
				{
					string schema = null, name = x.V;
					if (i + 2 < t.Count && t[i + 1].Op(".") && t[i + 2].Name) { schema = x.V; name = t[i + 2].V; i += 2; }
					string alias = name;
					if (i + 1 < t.Count && t[i + 1].Is("AS")) i++;
					if (i + 1 < t.Count && t[i + 1].Name && !(t[i + 1].K == K.W && (JoinW.Contains(t[i + 1].V) || FromEnd.Contains(t[i + 1].V) || t[i + 1].Is("WITH")))) alias = t[++i].V;
					if (x.K != K.Raw) r.From.Add((alias, name, schema));
					expect = false;
				}
			}
		}
		return r;
	}

	void AddItem(List<T> e)
	{
		if (e.Count == 0) return;
		if (e[^1].Op("*")) { Stars++; Items.Add((e, null)); return; }
		string name = null;
		if (e.Count >= 3 && e[^2].Is("AS")) { name = e[^1].V; e = e.Take(e.Count - 2).ToList(); }
		else if (e.Count >= 2 && e[^1].Name && !e[^2].Op(".") && !(e[^1].K == K.W && Tsql.IsStop(e[^1].V)) && !(e[^2].K == K.Op && !e[^2].Op(")"))) { name = e[^1].V; e = e.Take(e.Count - 1).ToList(); }
		else if (e.Count == 1 && e[0].Name || e.Count == 3 && e[1].Op(".") && e[2].Name) name = e[^1].V;
		Items.Add((e, name));
	}
}

/// <summary>Static type of a T-SQL expression, as SQL Server would give it (null when unknown).</summary>
sealed class Infer
{
	readonly Session s; readonly SelInfo sel;
	public Infer(Session s, SelInfo sel) { this.s = s; this.sel = sel; }

	Col Column(string qual, string name)
	{
		foreach (var f in sel.From)
		{
			if (qual != null && !f.alias.Eq(qual) && !f.table.Eq(qual)) continue;
			var c = s.Table(f.schema, f.table)?.Find(name);
			if (c != null) return c;
		}
		return null;
	}

	public TT Of(List<T> e) => Of(e, 0, e.Count);

	TT Of(List<T> t, int a, int b)
	{
		if (b <= a) return null;
		if (t[a].Op("(") && Tsql.Match(t, a) == b - 1)
		{
			if (t[a + 1].Is("SELECT"))
			{
				var sub = SelInfo.Parse(t.Skip(a + 1).Take(b - a - 2).ToList(), 0);
				return sub != null && sub.Items.Count > 0 && sub.Stars == 0 ? new Infer(s, sub).Of(sub.Items[0].expr) : null;
			}
			return Of(t, a + 1, b - 1);
		}
		// binary operators at depth 0
		var ops = new List<int>();
		for (int i = a, d = 0; i < b; i++)
		{
			if (t[i].Op("(")) d++; else if (t[i].Op(")")) d--;
			else if (t[i].Is("CASE")) d++; else if (t[i].Is("END")) d--;
			else if (d == 0 && i > a && t[i].K == K.Op && t[i].V is "+" or "-" or "*" or "/" or "%" && !(t[i - 1].K == K.Op && !t[i - 1].Op(")"))) ops.Add(i);
		}
		if (ops.Count > 0)
		{
			var parts = new List<TT>(); int st = a;
			foreach (var o in ops.Append(b)) { parts.Add(Of(t, st, o)); st = o + 1; }
			if (parts.Any(p => p == null)) return null;
			// Concatenated strings get a fixed nvarchar(4000) or varchar(8000) type here, whereas
			// SQL Server derives the result length from the operands' lengths.
			if (parts.All(p => p.Str)) return TT.Of(parts.Any(p => p.Uni) ? "nvarchar(4000)" : "varchar(8000)");
			if (parts.Any(p => p.B == "datetime")) return TT.Of("datetime");
			var m = parts.Where(p => !p.Str).OrderByDescending(p => p.Rank).First();
			// Decimal arithmetic keeps the widest operand's type unchanged, e.g. decimal(5,2) *
			// decimal(5,2) stays decimal(5,2) here, while SQL Server computes a new precision and
			// scale for the result.
			return m.Rank < 1 ? TT.Of("int") : m;
		}
		var x = t[a];
		// Every @@ global other than @@IDENTITY is typed int here, including @@VERSION and
		// @@SERVERNAME, which SQL Server returns as nvarchar.
		if (x.K == K.Par && x.V.StartsWith("@@") && b - a == 1) return x.V.Eq("@@IDENTITY") ? TT.Of("numeric(38,0)") : TT.Of("int");
		if (b - a == 1)
		{
			switch (x.K)
			{
				// A literal with an exponent, such as 1e5, is typed numeric here (numeric(2,0) for
				// that one) though SQL Server types it float, and a whole number above int range
				// is typed bigint where SQL Server gives numeric.
				case K.Num: return x.V.Contains('.') || x.V.Contains('e') || x.V.Contains('E') ? TT.Of($"numeric({Math.Max(x.V.Length - 1, 1)},{(x.V.Contains('.') ? x.V.Length - x.V.IndexOf('.') - 1 : 0)})") : long.TryParse(x.V, out var l) && l <= int.MaxValue ? TT.Of("int") : TT.Of("bigint");
				case K.Str: return TT.Of($"varchar({Math.Max(1, x.V.Length)})");
				case K.NStr: return TT.Of($"nvarchar({Math.Max(1, x.V.Length)})");
				case K.Par: return s.ParamType(x.V);
				case K.W when x.Is("NULL"): return TT.Of("int");
				case K.W or K.Id: return Column(null, x.V)?.Type;
			}
			return null;
		}
		if (b - a == 3 && x.Name && t[a + 1].Op(".") && t[a + 2].Name) return Column(x.V, t[a + 2].V)?.Type;
		if (x.Op("-") || x.Op("+")) return Of(t, a + 1, b);
		if (x.K == K.W && t[a + 1].Op("(") && Tsql.Match(t, a + 1) == b - 1)
		{
			int s0 = a + 2, e = b - 1;
			var args = new List<(int, int)>();
			for (int i = s0, d = 0, st = s0; i <= e; i++)
			{
				if (i == e || d == 0 && t[i].Op(",")) { args.Add((st, i)); st = i + 1; continue; }
				if (t[i].Op("(")) d++; else if (t[i].Op(")")) d--;
			}
			TT A(int n) => n < args.Count ? Of(t, args[n].Item1, args[n].Item2) : null;
			TT StrOf(TT v) => v == null || !v.Str ? TT.Of("nvarchar(4000)") : TT.Of((v.Uni ? "nvarchar" : "varchar") + "(" + (v.L <= 0 ? "max" : v.L) + ")");
			switch (x.V.ToUpperInvariant())
			{
				case "COUNT": return TT.Of("int");
				case "COUNT_BIG": return TT.Of("bigint");
				case "SUM": case "AVG": { var v = A(0); return v == null ? null : v.Rank >= 0 && v.Rank < 3 ? TT.Of("int") : v.B is "decimal" or "numeric" ? TT.Of($"decimal(38,{v.S})") : v; }
				case "MAX": case "MIN": case "ABS": case "ROUND": case "FLOOR": case "CEILING": return A(0);
				case "ISNULL": case "COALESCE": return A(0);
				case "CAST":
					for (int i = s0, d = 0; i < e; i++) { if (t[i].Op("(")) d++; else if (t[i].Op(")")) d--; else if (d == 0 && t[i].Is("AS")) return CastType(t, i + 1, e); }
					return null;
				case "CONVERT": return args.Count > 0 ? CastType(t, args[0].Item1, args[0].Item2) : null;
				case "LEN": case "CHARINDEX": case "DATALENGTH": case "OBJECT_ID": return TT.Of("int");
				case "LEFT": case "RIGHT": case "SUBSTRING": case "LTRIM": case "RTRIM": case "UPPER": case "LOWER": case "REPLACE": return StrOf(A(0));
				case "STR": return TT.Of("varchar(10)");
				case "CHAR": return TT.Of("char(1)");
				case "GETDATE": case "GETUTCDATE": return TT.Of("datetime");
				case "SCOPE_IDENTITY": return TT.Of("numeric(38,0)");
			}
		}
		return null;
	}

	static TT CastType(List<T> t, int a, int e)
	{
		var tt = TT.Of(string.Concat(t.Skip(a).Take(e - a).Select(x => x.V + (x.K == K.W ? " " : ""))));
		if (tt.B is "nvarchar" or "varchar" or "nchar" or "char" or "binary" or "varbinary" && !(e - a > 1)) tt.L = 30;
		return tt;
	}
}
