// Stand-in for Microsoft SQL Server written for this project: stored procedures and multi-statement
// table-valued functions, kept as CREATE text in __meta and run here when called. Only what the project's
// bodies use: parameters (defaults, OUTPUT), DECLARE/SET/SELECT @v =, IF/ELSE, WHILE, BEGIN..END, TRY/CATCH,
// RETURN, STATIC cursors and table variables. Plain statements go through Session.Stmt with the variables
// bound as SQLite parameters; expressions and conditions are evaluated by SQLite the same way.
using System.Collections.Concurrent;
using System.Net.Sockets;
using SQLitePCL;

namespace SqlServer;

/// <summary>A statement of a body: 's' plain (St), 'b' BEGIN..END, 'i' IF St A ELSE B, 'w' WHILE St A, 't' TRY A CATCH B.</summary>
sealed class Node { public char K; public List<T> St; public List<Node> A, B; }

sealed class Param { public string Name; public TT Type; public List<T> Dflt; public bool Out; }

/// <summary>An argument of a call; V receives an OUTPUT value.</summary>
sealed class Arg { public string Name, Var; public object V; public TT T; public bool Out, Dflt; }

/// <summary>A procedure or function as its CREATE text says: parameters, returned table and body.</summary>
sealed class Module
{
	public string Name, Ret; public List<Param> Ps = new(); public List<(string n, TT t)> Cols; public List<Node> Body;
	static readonly ConcurrentDictionary<string, Module> cache = new();

	public static Module Of(string text) => cache.GetOrAdd(text, Parse);

	static SqlErr Syntax(List<T> t, int i) => new(102, $"Incorrect syntax near '{(i < t.Count ? t[i].V : "the end of the module")}'.");

	public static string Txt(List<T> t, int a, int b) => string.Concat(t.Skip(a).Take(b - a).Select(x => x.V + (x.K == K.W ? " " : "")));

	/// <summary>Column definitions in the parentheses at t[open]: name, type and its length only.</summary>
	public static List<(string, TT)> Columns(List<T> t, int open) =>
		Ddl.Commas(t, open + 1, Tsql.Match(t, open)).Select(r =>
		{
			int e = r.a + 2; if (e < r.b && t[e].Op("(")) e = Tsql.Match(t, e) + 1;
			return (t[r.a].V, TT.Of(Txt(t, r.a + 1, e)));
		}).ToList();

	static Module Parse(string text)
	{
		var t = Tsql.Lex(text); var m = new Module(); int i = 1;
		if (t[i].Is("OR")) i += 2;
		bool fn = t[i++].Is("FUNCTION");
		if (i + 2 < t.Count && t[i].V.Eq("dbo") && t[i + 1].Op(".")) i += 2;
		m.Name = t[i++].V;
		int body = -1;
		for (int j = i, d = 0; j < t.Count && body < 0; j++)
		{
			if (t[j].Op("(")) d++; else if (t[j].Op(")")) d--;
			else if (d == 0 && t[j].Is("AS")) body = j;
		}
		if (body < 0) throw Syntax(t, t.Count);
		int pe = body;
		if (fn)
		{
			pe = t.FindIndex(i, x => x.Is("RETURNS"));
			// Scalar functions and inline table-valued functions are refused here, although SQL
			// Server supports both.
			if (pe < 0 || t[pe + 1].K != K.Par || !t[pe + 2].Is("TABLE"))
				throw new SqlErr(50000, $"Function '{m.Name}': only multi-statement table-valued functions are supported by this server.");
			m.Ret = t[pe + 1].V; m.Cols = Columns(t, pe + 3);
		}
		int a = i, b = pe;
		if (a < b && t[a].Op("(") && Tsql.Match(t, a) == b - 1) { a++; b--; }
		foreach (var (x, y) in Ddl.Commas(t, a, b))
		{
			if (t[x].K != K.Par) throw Syntax(t, x);
			var p = new Param { Name = t[x].V }; int k = x + 1, e = y;
			if (t[k].Is("AS")) k++;
			for (; e > k && t[e - 1].Is("OUTPUT", "OUT", "READONLY"); e--) p.Out |= !t[e - 1].Is("READONLY");
			int eq = t.FindIndex(k, e - k, z => z.Op("="));
			p.Type = TT.Of(Txt(t, k, eq < 0 ? e : eq));
			if (eq >= 0) p.Dflt = t.GetRange(eq + 1, e - eq - 1);
			m.Ps.Add(p);
		}
		m.Body = new Parser(t).All(body + 1);
		return m;
	}
}

/// <summary>Splits a body into statements and the blocks, IFs, WHILEs and TRY/CATCHs around them.</summary>
sealed class Parser
{
	readonly List<T> t; readonly int n; int i;
	public static readonly HashSet<string> Start = new(Tsql.Starters.Concat(new[] { "OPEN", "FETCH", "CLOSE", "DEALLOCATE", "BREAK", "CONTINUE" }), IC);
	public Parser(List<T> t) { this.t = t; n = t.Count; }

	public List<Node> All(int from) { i = from; return Seq(() => false); }

	List<Node> Seq(Func<bool> stop)
	{
		var r = new List<Node>();
		while (true)
		{
			while (i < n && t[i].Op(";")) i++;
			if (i >= n || stop()) return r;
			r.Add(One());
		}
	}

	List<Node> Block(string w)
	{
		var r = Seq(() => t[i].Is("END") && (w == null || i + 1 < n && t[i + 1].Is(w)));
		if (i >= n) throw new SqlErr(102, "Incorrect syntax near the end of the module: END is missing.");
		i += w == null ? 1 : 2;
		return r;
	}

	Node One()
	{
		T x = t[i], nx = i + 1 < n ? t[i + 1] : null;
		if (x.Is("BEGIN") && nx != null && nx.Is("TRY"))
		{
			i += 2; var a = Block("TRY");
			if (i + 1 >= n || !t[i].Is("BEGIN") || !t[i + 1].Is("CATCH")) throw new SqlErr(102, "Incorrect syntax: END TRY must be followed by BEGIN CATCH.");
			i += 2;
			return new Node { K = 't', A = a, B = Block("CATCH") };
		}
		if (x.Is("BEGIN") && !(nx != null && nx.Is("TRAN", "TRANSACTION", "DISTRIBUTED"))) { i++; return new Node { K = 'b', A = Block(null) }; }
		if (x.Is("IF", "WHILE"))
		{
			int c = ++i; i = End(i, true);
			var nd = new Node { K = x.Is("IF") ? 'i' : 'w', St = t.GetRange(c, i - c), A = new() { One() } };
			int k = i; while (k < n && t[k].Op(";")) k++;
			if (nd.K == 'i' && k < n && t[k].Is("ELSE")) { i = k + 1; nd.B = new() { One() }; }
			return nd;
		}
		int s = i; i = End(i + 1, false);
		return new Node { K = 's', St = t.GetRange(s, i - s) };
	}

	/// <summary>Where a condition (cond) or a plain statement that started at s-1 ends.</summary>
	int End(int s, bool cond)
	{
		int j = s;
		for (int d = 0, c = 0; j < n; j++)
		{
			var x = t[j];
			if (x.Op("(")) d++; else if (x.Op(")")) d--;
			if (d > 0 || x.K != K.W && !x.Op(";")) continue;
			if (x.Is("CASE")) c++;
			else if (x.Is("END")) { if (c > 0) c--; else break; }
			else if (c > 0) continue;
			else if (cond ? Start.Contains(x.V) : x.Op(";") || x.Is("ELSE") || Start.Contains(x.V) && Tsql.NewStmt(t.GetRange(s - 1, j - s + 1), t, j)) break;
		}
		return j;
	}
}

sealed partial class Session
{
	sealed class Cur { public List<T> Sel; public List<object[]> Rows; public int Pos; }
	sealed class Frame { public readonly Dictionary<string, string> Tabs = new(IC); public readonly Dictionary<string, Cur> Curs = new(IC); }
	sealed class Ret : Exception { public readonly int V; public Ret(int v) { V = v; } }
	Frame fr = new(); int quiet, tvN; string src = "";
	public int Fetch = -1, LastErr;

	static bool Flow(List<T> s) =>
		s[0].Is("DECLARE", "IF", "WHILE", "RETURN", "OPEN", "FETCH", "CLOSE", "DEALLOCATE") || s[0].Is("BEGIN") && !(s.Count > 1 && s[1].Is("TRAN", "TRANSACTION"))
		|| s[0].Is("SET", "SELECT") && s.Count > 2 && s[1].K == K.Par && !s[1].V.StartsWith("@@") && s[2].Op("=");

	/// <summary>A batch with variables or control flow runs as one body.</summary>
	void Script(List<T> toks, string sql)
	{
		var saved = (fr, src); fr = new(); src = sql;
		try { Do(new Parser(toks).All(0)); } catch (Ret) { }
		finally { Drop(fr.Tabs.Values); (fr, src) = saved; }
		if (attached.Count > 0 && TranCount == 0) Detach();
	}

	void Do(List<Node> ns) { foreach (var nd in ns) Do(nd); }

	void Do(Node nd)
	{
		switch (nd.K)
		{
			case 'b': Do(nd.A); break;
			case 'i': if (Cond(nd.St)) Do(nd.A); else if (nd.B != null) Do(nd.B); break;
			case 'w': while (Cond(nd.St)) Do(nd.A); break;
			case 't':
				try { Do(nd.A); }
				catch (Exception e) when (e is not (Ret or IOException or SocketException))
				{
					var m = Internal(e); Trace($"[{Spid}] caught {m.Num}: {m.Message}");
					TranLost(); LastErr = m.Num; Do(nd.B);
				}
				break;
			default: Leaf(nd.St); LastErr = 0; break;
		}
	}

	void Leaf(List<T> st)
	{
		T t0 = st[0], t1 = st.Count > 1 ? st[1] : null;
		bool assign = t1 != null && t1.K == K.Par && !t1.V.StartsWith("@@") && st.Count > 2 && st[2].Op("=");
		if (t0.Is("SET") && assign) { Assign(t1.V, Eval(st, 3)); RowCount = 1; }
		else if (t0.Is("SELECT") && assign) SelAssign(st);
		else if (t0.Is("DECLARE")) Declare(st);
		else if (t0.Is("OPEN", "FETCH", "CLOSE", "DEALLOCATE")) Cursor(st);
		else if (t0.Is("RETURN")) throw new Ret(st.Count > 1 && Eval(st, 1) is object v ? (int)Conv.Long(v) : 0);
		else Stmt(Vars(st), src);
	}

	/// <summary>Table variables become their temp tables.</summary>
	List<T> Vars(List<T> st) => fr.Tabs.Count == 0 ? st : st.Select(x => x.K == K.Par && fr.Tabs.TryGetValue(x.V, out var n) ? new T(K.Raw, n) : x).ToList();

	void Assign(string name, object v)
	{
		if (!prm.TryGetValue(name, out var p)) throw new SqlErr(137, $"Must declare the scalar variable \"{name}\".");
		prm[name] = (Conv.Cast(v is int i ? (long)i : v, p.t), p.t);
	}

	/// <summary>Rows of a SELECT (with variables, table variables and table-valued functions), sending nothing.</summary>
	List<object[]> Query(List<T> st)
	{
		var temps = new List<string>();
		try
		{
			var tr = new Tr(this); var sql = tr.Dml(tr.Norm(Tvf(Vars(st), temps)));
			Trace($"[{Spid}:{Db}] eval: {sql}");
			if (raw.sqlite3_prepare_v2(H, sql, out var stmt, out _) != raw.SQLITE_OK) throw Lite.Fail(H);
			using (stmt)
			{
				Bind(stmt);
				var rows = new List<object[]>(); int rc;
				while ((rc = raw.sqlite3_step(stmt)) == raw.SQLITE_ROW)
				{
					var r = new object[raw.sqlite3_column_count(stmt)];
					for (int k = 0; k < r.Length; k++) r[k] = Lite.Get(stmt, k);
					rows.Add(r);
				}
				if (rc != raw.SQLITE_DONE) throw Lite.Fail(H);
				return rows;
			}
		}
		finally { Drop(temps); }
	}

	static T W(string w) => new(K.W, w);

	object Eval(List<T> e, int from)
	{
		var q = new List<T> { W("SELECT") }; q.AddRange(e.Skip(from));
		var r = Query(q);
		return r.Count > 0 ? r[0][0] : null;
	}

	bool Cond(List<T> c)
	{
		var q = new List<T> { W("SELECT"), W("CASE"), W("WHEN") }; q.AddRange(c);
		q.AddRange(new[] { W("THEN"), new T(K.Num, "1"), W("ELSE"), new T(K.Num, "0"), W("END") });
		return Query(q)[0][0] is long l && l == 1;
	}

	void Declare(List<T> st)
	{
		if (st[1].K != K.Par) // DECLARE c CURSOR [LOCAL|GLOBAL] [STATIC|...] FOR SELECT ...
		{
			int f = st.FindIndex(x => x.Is("FOR"));
			if (f < 0 || !st[2].Is("CURSOR")) throw new SqlErr(102, $"Incorrect syntax near '{st[1].V}'.");
			fr.Curs[st[1].V] = new Cur { Sel = st.GetRange(f + 1, st.Count - f - 1) };
			return;
		}
		foreach (var (a, b) in SqlServer.Ddl.Commas(st, 1, st.Count))
		{
			string name = st[a].V; int k = a + 1;
			if (st[k].Is("AS")) k++;
			if (st[k].Is("TABLE")) { fr.Tabs[name] = NewTable(Module.Columns(st, k + 1)); continue; }
			int eq = st.FindIndex(k, b - k, x => x.Op("="));
			// A second DECLARE of a name that is already held keeps the old type and value, and
			// assigns again only if it has an initializer. SQL Server rejects a repeated
			// declaration in one batch with error 134.
			if (!prm.ContainsKey(name)) prm[name] = (null, TT.Of(Module.Txt(st, k, eq < 0 ? b : eq)));
			if (eq >= 0) Assign(name, Eval(st.GetRange(eq + 1, b - eq - 1), 0));
		}
	}

	/// <summary>SELECT @a = x, @b = y FROM ...: the last row's values, none when there is no row.</summary>
	void SelAssign(List<T> st)
	{
		int end = 1;
		for (int d = 0; end < st.Count; end++)
		{
			if (st[end].Op("(")) d++; else if (st[end].Op(")")) d--;
			else if (d == 0 && st[end].Is("FROM", "WHERE", "GROUP", "ORDER", "HAVING", "UNION")) break;
		}
		var names = new List<string>(); var q = new List<T> { st[0] };
		foreach (var (a, b) in SqlServer.Ddl.Commas(st, 1, end))
		{
			if (st[a].K != K.Par || !st[a + 1].Op("=")) throw new SqlErr(141, "A SELECT statement that assigns a value to a variable must not be combined with data-retrieval operations.");
			if (names.Count > 0) q.Add(new T(K.Op, ","));
			names.Add(st[a].V); q.AddRange(st.GetRange(a + 2, b - a - 2));
		}
		q.AddRange(st.Skip(end));
		var rows = Query(q);
		if (rows.Count > 0) for (int k = 0; k < names.Count; k++) Assign(names[k], rows[^1][k]);
		RowCount = rows.Count;
	}

	void Cursor(List<T> st)
	{
		int k = 1;
		// Only FETCH [NEXT] is understood. PRIOR, FIRST, LAST, ABSOLUTE and RELATIVE, which SQL
		// Server accepts for scrollable cursors, are taken here as the cursor name and end in
		// error 16916.
		if (st[0].Is("FETCH") && st[k].Is("NEXT")) k++;
		if (st[0].Is("FETCH") && st[k].Is("FROM")) k++;
		if (st[k].Is("GLOBAL")) k++;
		var name = st[k].V;
		// Cursors live in the current frame, which each batch, procedure call and function call
		// replaces. A GLOBAL cursor is therefore not seen outside the body that declared it,
		// unlike SQL Server, where it lasts for the connection.
		if (!fr.Curs.TryGetValue(name, out var c)) throw new SqlErr(16916, $"A cursor with the name '{name}' does not exist.");
		// Every cursor is read in full at OPEN, whatever options it was declared with. It never
		// sees later changes to its rows, as SQL Server's dynamic and keyset cursors would.
		if (st[0].Is("OPEN")) { c.Rows = Query(c.Sel); c.Pos = 0; }
		else if (st[0].Is("CLOSE")) c.Rows = null;
		else if (st[0].Is("DEALLOCATE")) fr.Curs.Remove(name);
		else
		{
			if (c.Rows == null) throw new SqlErr(16917, "Cursor is not open.");
			if (c.Pos >= c.Rows.Count) { Fetch = -1; return; }
			var row = c.Rows[c.Pos++]; Fetch = 0;
			var into = st.Skip(k + 1).Where(x => x.K == K.Par).ToList();
			if (into.Count != row.Length) throw new SqlErr(16924, "Cursorfetch: The number of variables declared in the INTO list must match that of selected columns.");
			for (int i = 0; i < into.Count; i++) Assign(into[i].V, row[i]);
		}
	}

	/// <summary>A table variable or a function's result: a temp table with the declared columns.</summary>
	string NewTable(List<(string n, TT t)> cols)
	{
		var name = "__tv" + Interlocked.Increment(ref tvN);
		Lite.Exec(H, $"CREATE TEMP TABLE {T.Q(name)} ({string.Join(", ", cols.Select(c => new ColDef { Name = c.n, Type = c.t }.Sql()))})");
		return "temp." + T.Q(name);
	}

	void Drop(IEnumerable<string> tabs)
	{
		foreach (var x in tabs.ToList()) try { Lite.Exec(H, "DROP TABLE IF EXISTS " + x); } catch (SqlErr) { }
	}

	/// <summary>Calls of table-valued functions after FROM or JOIN are run and replaced by their result tables.</summary>
	List<T> Tvf(List<T> st, List<string> temps)
	{
		List<T> o = null;
		for (int k = 0; k < st.Count; k++)
		{
			o?.Add(st[k]);
			if (!st[k].Is("FROM", "JOIN")) continue;
			int j = k + 1;
			if (j + 2 < st.Count && st[j].V.Eq("dbo") && st[j + 1].Op(".")) j += 2;
			if (j + 1 >= st.Count || !st[j].Name || !st[j + 1].Op("(")) continue;
			if (Lite.Scalar(H, "SELECT val FROM __meta WHERE kind = 'func' AND name = ?1", st[j].V) is not string text) continue;
			int e = Tsql.Match(st, j + 1);
			var args = SqlServer.Ddl.Commas(st, j + 2, e).Select(r => Eval(st.GetRange(r.a, r.b - r.a), 0)).ToList();
			o ??= st.Take(k + 1).ToList();
			var tab = Func(Module.Of(text), args); temps.Add(tab);
			o.Add(new T(K.Raw, tab));
			var nx = e + 1 < st.Count ? st[e + 1] : null;
			if (nx == null || !(nx.Is("AS") || nx.K == K.Id || nx.K == K.W && !Tsql.IsStop(nx.V) && !Parser.Start.Contains(nx.V))) { o.Add(W("AS")); o.Add(new T(K.Id, st[j].V)); }
			k = e;
		}
		return o ?? st;
	}

	string Func(Module m, List<object> args)
	{
		// A function's parameter defaults are never used here, and every argument must be given.
		// DEFAULT passed as an argument is evaluated as an expression, whereas SQL Server puts the
		// parameter's default in its place.
		if (args.Count != m.Ps.Count) throw new SqlErr(313, $"An insufficient number of arguments were supplied for the procedure or function {m.Name}.");
		var saved = (prm, fr); prm = new(IC); fr = new(); quiet++;
		try
		{
			for (int k = 0; k < m.Ps.Count; k++) { prm[m.Ps[k].Name] = (null, m.Ps[k].Type); Assign(m.Ps[k].Name, args[k]); }
			var tab = NewTable(m.Cols); fr.Tabs[m.Ret] = tab;
			try { Do(m.Body); } catch (Ret) { }
			fr.Tabs.Remove(m.Ret);
			return tab;
		}
		finally { Drop(fr.Tabs.Values); (prm, fr) = saved; quiet--; }
	}

	/// <summary>Runs a stored procedure: its RETURN status; OUTPUT arguments get their values. bad: the
	/// transaction count changed (error 266 sent, as SQL Server does).</summary>
	int Call(string name, List<Arg> args, out bool bad)
	{
		var text = Lite.Scalar(H, "SELECT val FROM __meta WHERE kind = 'proc' AND name = ?1", name) as string ?? throw new SqlErr(2812, $"Could not find stored procedure '{name}'.");
		var m = Module.Of(text);
		Trace($"[{Spid}] exec {m.Name} " + string.Join(", ", args.Select(a => $"{a.Name}={(a.V is byte[] b ? $"<{b.Length} bytes>" : a.V)}{(a.Out ? " OUT" : "")}")));
		var given = new Dictionary<Param, Arg>();
		for (int k = 0; k < args.Count; k++)
		{
			var a = args[k];
			// A positional argument that follows a named one is matched by its position here. SQL
			// Server refuses that order with error 119.
			var p = string.IsNullOrEmpty(a.Name) ? (k < m.Ps.Count ? m.Ps[k] : throw new SqlErr(8144, $"Procedure or function {m.Name} has too many arguments specified."))
				: m.Ps.Find(x => x.Name.Eq(a.Name)) ?? throw new SqlErr(8145, $"{a.Name} is not a parameter for procedure {m.Name}.");
			if (a.Out && !p.Out) throw new SqlErr(8162, $"The formal parameter \"{p.Name}\" was not declared as an OUTPUT parameter, but the actual parameter passed in requested output.");
			if (string.IsNullOrEmpty(a.Name)) a.Name = p.Name;
			a.T = p.Type;
			if (!a.Dflt) given[p] = a;
		}
		var saved = (prm, fr, fmtOnly, browse, noCount, inRpc); int tc = TranCount, status = 0;
		prm = new(IC); fr = new(); inRpc = true;
		try
		{
			foreach (var p in m.Ps)
			{
				prm[p.Name] = (null, p.Type);
				if (given.TryGetValue(p, out var a)) Assign(p.Name, a.V);
				else if (p.Dflt != null) Assign(p.Name, Eval(p.Dflt, 0));
				else throw new SqlErr(201, $"Procedure or function '{m.Name}' expects parameter '{p.Name}', which was not supplied.");
			}
			try { Do(m.Body); } catch (Ret r) { status = r.V; }
			foreach (var (p, a) in given) if (a.Out) a.V = prm[p.Name].v;
			foreach (var a in args) if (a.Out) Trace($"[{Spid}] {m.Name} out {a.Name}={a.V}");
		}
		finally { Drop(fr.Tabs.Values); (prm, fr, fmtOnly, browse, noCount, inRpc) = saved; }
		if (attached.Count > 0 && TranCount == 0) Detach();
		bad = TranCount != tc;
		if (bad) Msg(266, $"Transaction count after EXECUTE indicates a mismatching number of BEGIN and COMMIT statements. Previous count = {tc}, current count = {TranCount}.", 16);
		return status;
	}

	/// <summary>RETURNVALUE token of an OUTPUT parameter of an RPC.</summary>
	void RetVal(int ord, Arg a)
	{
		var c = new ColOut { T = Tds.Sendable(a.T, true) };
		o.U8(0xAC); o.U16(ord); o.BV(a.Name); o.U8(1); o.I32(0); o.U16(1);
		Tds.TypeInfo(o, c); Tds.Value(o, c, a.V);
	}

	/// <summary>EXEC [@rc =] name [[@p =] value [OUTPUT], ...] in a batch or a body.</summary>
	void ExecProc(List<T> st, int i, string name, string rcVar)
	{
		var args = new List<Arg>();
		foreach (var (a, b) in SqlServer.Ddl.Commas(st, i, st.Count))
		{
			var g = new Arg(); int k = a, e = b;
			if (st[k].K == K.Par && k + 1 < e && st[k + 1].Op("=")) { g.Name = st[k].V; k += 2; }
			if (e > k + 1 && st[e - 1].Is("OUTPUT", "OUT")) { g.Out = true; e--; }
			if (e == k + 1 && st[k].Is("DEFAULT")) g.Dflt = true;
			else if (e == k + 1 && st[k].K == K.Par && !st[k].V.StartsWith("@@"))
				g.V = prm.TryGetValue(g.Var = st[k].V, out var p) ? p.v : throw new SqlErr(137, $"Must declare the scalar variable \"{st[k].V}\".");
			else g.V = Eval(st.GetRange(k, e - k), 0);
			args.Add(g);
		}
		int rs = Call(name, args, out var bad);
		foreach (var g in args) if (g.Out && g.Var != null) Assign(g.Var, g.V);
		if (rcVar != null) Assign(rcVar, (long)rs);
		o.U8(0x79); o.I32(rs);
		Done(0xFE, 0x01 | (bad ? 2 : 0), 0xE0, 0);
		DoneTok(0xE0, 0, false, bad);
	}
}
