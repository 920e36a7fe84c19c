// Stand-in for Microsoft SQL Server written for this project: one client connection speaking TDS 7.4 — its
// login, requests (batches, RPCs, transaction requests), session state and the statements it runs on SQLite.
using System.Net.Sockets;
using System.Text;
using System.Text.RegularExpressions;
using Microsoft.Data.Sqlite;
using SQLitePCL;

namespace SqlServer;

sealed partial class Session
{
	static int spids = 50; static long tranIds;
	readonly TcpClient client; readonly NetworkStream ns;
	public readonly int Spid = Interlocked.Increment(ref spids);
	public string Db; string loginDb; int dbGen; SqliteConnection conn; public sqlite3 H;
	public int TranCount; long tranId;
	public object LastIdent; public long RowCount;
	bool fmtOnly, browse, noCount, inRpc;
	int packet = 4096, ddlVer = -1, lastDone = -1, sentId;
	readonly Dictionary<string, Tbl> cache = new(IC);
	readonly HashSet<string> attached = new(IC);
	Dictionary<string, (object v, TT t)> prm = new(IC);
	Buf o = new();

	public Session(TcpClient c) { client = c; ns = c.GetStream(); }

	public void Run()
	{
		try
		{
			while (Read() is var (type, status, data))
			{
				o = new Buf(); lastDone = -1;
				if ((status & 0x08) != 0) Reset();
				try
				{
					switch (type)
					{
						case 0x12: PreLogin(); break;
						case 0x10: if (!Login(data)) { Send(); return; } break;
						case 0x01: Check(); prm = new(IC); Batch(Encoding.Unicode.GetString(data, Headers(data), data.Length - Headers(data))); End(); break;
						case 0x03: Check(); Rpc(new Rd(data, Headers(data))); break;
						case 0x0E: Check(); TransMgr(new Rd(data, Headers(data))); break;
						case 0x06: Done(0xFD, 0x20, 0, 0); break;
						default: throw new SqlErr(4002, $"The incoming tabular data stream (TDS) protocol stream is incorrect (packet type {type}).");
					}
				}
				catch (Exception e) when (e is not (IOException or SocketException))
				{
					var m = Internal(e);
					o = new Buf(); Msg(m.Num, m.Message, m.Cls); Done(0xFD, 0x02, 0, 0);
				}
				Send();
			}
		}
		catch (Exception e) when (e is IOException or SocketException or ObjectDisposedException) { }
		catch (Exception e) { Console.Error.WriteLine($"spid {Spid}: {e}"); }
		finally
		{
			try { if (TranCount > 0) Lite.Exec(H, "ROLLBACK"); } catch { }
			conn?.Dispose(); client.Dispose();
		}
	}

	// ---- packets ----
	(int type, int status, byte[] data)? Read()
	{
		var ms = new MemoryStream(); var h = new byte[8]; int type = -1, st = 0;
		while (true)
		{
			if (!Fill(h)) return null;
			var body = new byte[((h[2] << 8) | h[3]) - 8];
			if (!Fill(body)) return null;
			if (type < 0) { type = h[0]; st = h[1]; }
			ms.Write(body);
			if ((h[1] & 1) != 0) return (type, st, ms.ToArray());
		}
	}

	bool Fill(byte[] b)
	{
		for (int r = 0, k; r < b.Length; r += k) if ((k = ns.Read(b, r, b.Length - r)) <= 0) return false;
		return true;
	}

	void Send()
	{
		int chunk = packet - 8, n = Math.Max(1, (o.N + chunk - 1) / chunk);
		var all = new byte[o.N + n * 8];
		for (int i = 0, w = 0; i < n; i++)
		{
			int len = Math.Min(chunk, o.N - i * chunk);
			all[w] = 4; all[w + 1] = (byte)(i == n - 1 ? 1 : 0); all[w + 2] = (byte)((len + 8) >> 8); all[w + 3] = (byte)(len + 8);
			all[w + 4] = (byte)(Spid >> 8); all[w + 5] = (byte)Spid; all[w + 6] = (byte)(++sentId); all[w + 7] = 0;
			Array.Copy(o.B, i * chunk, all, w + 8, len); w += len + 8;
		}
		ns.Write(all);
	}

	static int Headers(byte[] d) => d.Length >= 4 && BitConverter.ToInt32(d, 0) is int n && n >= 4 && n <= d.Length && d.Length > 4 && BitConverter.ToInt32(d, 4) <= n ? n : 0;

	// ---- tokens ----
	void Msg(int num, string text, byte cls, bool info = false)
	{
		o.U8(info || cls <= 10 ? 0xAB : 0xAA); int at = o.N; o.U16(0);
		o.I32(num); o.U8(1); o.U8(cls); o.UV(text); o.BV("localhost"); o.BV(""); o.I32(1); o.Len16(at);
	}
	void Done(int tok, int status, int cmd, long rows) { lastDone = o.N; o.U8(tok); o.U16(status); o.U16(cmd); o.I64(rows); }
	void DoneTok(int cmd, long rows, bool count, bool err = false) { if (quiet == 0) Done(inRpc ? 0xFF : 0xFD, 0x01 | (count ? 0x10 : 0) | (err ? 0x02 : 0), cmd, rows); }
	void End()
	{
		if (lastDone >= 0 && lastDone + 13 == o.N) o.B[lastDone + 1] &= 0xFE;
		else Done(0xFD, 0, 0, 0);
	}
	void Env(int type, string nw, string old) { o.U8(0xE3); int at = o.N; o.U16(0); o.U8(type); o.BV(nw); o.BV(old); o.Len16(at); }
	void EnvB(int type, byte[] nw, byte[] old) { o.U8(0xE3); int at = o.N; o.U16(0); o.U8(type); o.U8(nw.Length); o.Raw(nw); o.U8(old.Length); o.Raw(old); o.Len16(at); }

	// ---- login ----
	void PreLogin()
	{
		// Every prelogin gets these same fixed bytes and the client's prelogin data is never read,
		// unlike SQL Server, which builds its reply from what the client asked for.
		o.Raw(new byte[] { 0, 0, 0x1A, 0, 6, 1, 0, 0x20, 0, 1, 2, 0, 0x21, 0, 1, 3, 0, 0x22, 0, 0, 4, 0, 0x22, 0, 1, 0xFF,
			0x0F, 0x00, 0x07, 0xD0, 0, 0, 2, 0, 0 });
	}

	/// <summary>
	/// Any user name and password are accepted in this stub, and only an unknown database makes the
	/// login fail, whereas SQL Server checks the credentials and rejects a bad login with error
	/// 18456.
	/// </summary>
	bool Login(byte[] d)
	{
		string S(int off) { int p = BitConverter.ToUInt16(d, off), l = BitConverter.ToUInt16(d, off + 2); return Encoding.Unicode.GetString(d, p, l * 2); }
		packet = Math.Clamp(BitConverter.ToInt32(d, 8), 512, 32767);
		var name = S(68).Trim(); if (name == "") name = "master";
		var f = Dbs.Find(name);
		if (f == null)
		{
			Msg(4060, $"Cannot open database \"{name}\" requested by the login. The login failed.", 11);
			Msg(18456, $"Login failed for user '{S(40)}'.", 14);
			Done(0xFD, 0x02, 0, 0); return false;
		}
		Open(f.Value); loginDb = Db;
		Env(1, Db, "master");
		Msg(5701, $"Changed database context to '{Db}'.", 0, true);
		EnvB(7, Tds.Coll, Array.Empty<byte>());
		o.U8(0xAD); int at = o.N; o.U16(0); o.U8(1); o.Raw(new byte[] { 0x74, 0, 0, 4 }); o.BV("Microsoft SQL Server"); o.Raw(new byte[] { 0x0F, 0, 0x07, 0xD0 }); o.Len16(at);
		Env(4, packet.ToString(), "4096");
		Done(0xFD, 0, 0, 0);
		return true;
	}

	void Open((string name, string file, int gen) f)
	{
		var c = Dbs.Open(f.file, this);
		conn?.Dispose(); conn = c; H = c.Handle; Db = f.name; dbGen = f.gen; attached.Clear(); cache.Clear();
		raw.sqlite3_progress_handler(H, 1000000, _ => client.Client.Poll(0, SelectMode.SelectRead) && client.Client.Available == 0 ? 1 : 0, null);
	}

	/// <summary>A database dropped or made anew since this connection opened it is opened again.</summary>
	void Check()
	{
		if (Dbs.Gen.GetValueOrDefault(Db) == dbGen) return;
		var f = Dbs.Find(Db) ?? throw new SqlErr(911, $"Database '{Db}' does not exist. Make sure that the name is entered correctly.");
		TranCount = 0; Open(f);
	}

	void Reset()
	{
		if (TranCount > 0) { TranCount = 0; try { Lite.Exec(H, "ROLLBACK"); } catch (SqlErr) { } }
		fmtOnly = browse = noCount = false; prm.Clear(); fr = new(); Fetch = -1;
		if (loginDb != null && Db != loginDb) { var f = Dbs.Find(loginDb); if (f != null) Open(f.Value); }
	}

	public void Attach(string name)
	{
		if (attached.Contains(name)) return;
		var f = Dbs.Find(name) ?? throw new SqlErr(911, $"Database '{name}' does not exist. Make sure that the name is entered correctly.");
		// SQL Server allows a database to be reached for the first time inside an open
		// transaction, but this stub fails the statement instead.
		if (TranCount > 0) throw new SqlErr(50000, $"This server cannot open database '{name}' for the first time inside a transaction.");
		Lite.Exec(H, $"ATTACH DATABASE ?1 AS {T.Q(name)}", Path.Combine(Dbs.Dir, f.file));
		attached.Add(name);
	}

	void Detach()
	{
		foreach (var a in attached) Lite.Exec(H, $"DETACH DATABASE {T.Q(a)}");
		attached.Clear(); cache.Clear();
	}

	public Tbl Table(string schema, string name)
	{
		if (ddlVer != Dbs.DdlVer) { cache.Clear(); ddlVer = Dbs.DdlVer; }
		if (schema is "main") schema = null;
		var key = schema + "." + name;
		if (!cache.TryGetValue(key, out var t)) { try { t = Dbs.Load(H, schema, name); } catch (SqlErr) { t = null; } cache[key] = t; }
		return t;
	}

	public TT ParamType(string name) => prm.TryGetValue(name, out var p) ? p.t : null;

	// ---- transactions ----
	void Begin()
	{
		if (TranCount++ > 0) return;
		// BEGIN IMMEDIATE takes SQLite's write lock on the whole database file, so other sessions'
		// writes to that database wait or fail as busy, which Map reports as 1222. SQL Server
		// locks only the rows or pages a statement touches.
		Lite.Exec(H, "BEGIN IMMEDIATE");
		tranId = Interlocked.Increment(ref tranIds);
		EnvB(8, BitConverter.GetBytes(tranId), Array.Empty<byte>());
	}
	void Commit()
	{
		if (TranCount == 0) throw new SqlErr(3902, "The COMMIT TRANSACTION request has no corresponding BEGIN TRANSACTION.");
		if (--TranCount > 0) return;
		Lite.Exec(H, "COMMIT");
		EnvB(9, Array.Empty<byte>(), BitConverter.GetBytes(tranId));
	}
	void Rollback()
	{
		if (TranCount == 0) throw new SqlErr(3903, "The ROLLBACK TRANSACTION request has no corresponding BEGIN TRANSACTION.");
		TranCount = 0;
		Lite.Exec(H, "ROLLBACK");
		EnvB(10, Array.Empty<byte>(), BitConverter.GetBytes(tranId));
	}
	/// <summary>SQLite ends a transaction on its own after some errors; the client is told.</summary>
	void TranLost()
	{
		if (TranCount > 0 && raw.sqlite3_get_autocommit(H) != 0) { TranCount = 0; EnvB(10, Array.Empty<byte>(), BitConverter.GetBytes(tranId)); }
	}

	void TransMgr(Rd r)
	{
		int req = r.U16();
		switch (req)
		{
			case 5: Begin(); break;
			case 7: case 8:
				r.BV(); int flags = r.More ? r.U8() : 0;
				if (req == 7) Commit(); else Rollback();
				if ((flags & 1) != 0) Begin();
				break;
			// Savepoint and distributed-transaction requests sent as transaction-manager packets
			// fail in this stub, while SQL Server accepts them.
			default: throw new SqlErr(8509, "Distributed transactions are not supported by this server.");
		}
		Done(0xFD, 0, 0, 0);
	}

	// ---- RPC ----
	void Rpc(Rd r)
	{
		while (r.More)
		{
			int nlen = r.U16(); string name = nlen == 0xFFFF ? (r.U16() switch { 10 => "sp_executesql", int id => "#" + id }) : r.Uni(nlen);
			r.U16();
			var args = new List<(string name, object v, TT t, int st)>();
			while (r.More && r.Peek is not (0xFF or 0x80 or 0xFE))
			{
				var pn = r.BV(); int ps = r.U8(); var (v, t) = Tds.Param(r); args.Add((pn, v, t, ps));
			}
			bool last = !r.More || (r.U8() is var _ && !r.More);
			inRpc = true;
			int status = 0; bool proc = false;
			try
			{
				var pname = name.Replace("[", "").Replace("]", "");
				pname = pname.NoDbo();
				if (pname.StartsWith("sys.", StringComparison.OrdinalIgnoreCase)) pname = pname[4..];
				if (pname.Eq("sp_executesql"))
				{
					prm = new(IC);
					var decl = args.Count > 1 && args[1].name is "" or "@params" ? args[1].v as string : null;
					var types = new Dictionary<string, TT>(IC);
					if (decl != null)
						foreach (var part in Regex.Split(decl, @",(?![^(]*\))"))
						{
							var m = Regex.Match(part.Trim(), @"^(@\w+)\s+(.+?)(\s+(output|out))?$", RegexOptions.IgnoreCase);
							if (m.Success) types[m.Groups[1].Value] = TT.Of(m.Groups[2].Value);
						}
					foreach (var a in args.Skip(decl != null ? 2 : 1))
						prm[a.name] = (a.v, types.GetValueOrDefault(a.name) ?? a.t);
					var saved = (fmtOnly, browse, noCount); // SET inside sp_executesql ends with it, as in SQL Server
					if (Batch(args[0].v as string ?? "")) status = 2;
					(fmtOnly, browse, noCount) = saved;
				}
				else if (pname.Eq("sp_rename"))
				{
					new Ddl(this).Rename(args[0].v as string, args[1].v as string, args.Count > 2 ? args[2].v as string : null);
					Msg(15477, "Caution: Changing any part of an object name could break scripts and stored procedures.", 10, true);
				}
				else
				{
					var cargs = args.Select(a => new Arg { Name = a.name, V = a.v, Out = (a.st & 1) != 0, Dflt = (a.st & 2) != 0 }).ToList();
					int rs = Call(pname, cargs, out var bad);
					o.U8(0x79); o.I32(rs); proc = true;
					for (int k = 0; k < cargs.Count; k++)
						if (cargs[k].Out) RetVal(k, cargs[k]);
					if (bad) status = 2;
				}
			}
			catch (Exception e) when (e is not (IOException or SocketException)) { var m = Internal(e); Msg(m.Num, m.Message, m.Cls); status = 2; }
			inRpc = false;
			if (status == 0 && !proc) { o.U8(0x79); o.I32(0); }
			Done(0xFE, status | (last ? 0 : 1), 0xE0, 0);
			prm.Clear();
		}
	}

	// ---- batches ----
	/// <summary>Runs the statements of a batch; true when one failed (the rest are not run).</summary>
	bool Batch(string sql)
	{
		try
		{
			if (trace) Console.Error.WriteLine($"[{Spid}] batch: {sql}");
			var toks = Tsql.Lex(sql); var sts = Tsql.Split(toks);
			if (sts.Any(Flow)) { Script(toks, sql); return false; }
			foreach (var st in sts)
			{
				Stmt(st, sql);
				if (attached.Count > 0 && TranCount == 0) Detach(); // BEGIN IMMEDIATE would lock attached files too
			}
			return false;
		}
		catch (Exception e) when (e is not (IOException or SocketException))
		{
			var m = Internal(e);
			Msg(m.Num, m.Message, m.Cls);
			DoneTok(0, 0, false, true);
			TranLost();
			return true;
		}
	}

	SqlErr Internal(Exception e)
	{
		if (e is SqlErr se) return Map(se);
		Console.Error.WriteLine($"spid {Spid}: {e}");
		return new SqlErr(50000, "Internal error in the SQL Server stand-in: " + e.Message);
	}

	SqlErr Map(SqlErr e)
	{
		if (e.Num != 0) return e;
		var m = e.Message; Match x;
		if ((x = Regex.Match(m, @"#(\d+)#(.*)$", RegexOptions.Singleline)).Success) return new SqlErr(int.Parse(x.Groups[1].Value), x.Groups[2].Value);
		if ((x = Regex.Match(m, @"no such table: (?:\S+\.)?(\S+)")).Success) return new SqlErr(208, $"Invalid object name '{x.Groups[1].Value}'.");
		if ((x = Regex.Match(m, @"no such column: (?:\S+\.)?(\S+)")).Success) return new SqlErr(207, $"Invalid column name '{x.Groups[1].Value}'.");
		if ((x = Regex.Match(m, @"UNIQUE constraint failed: (\S+?)\.")).Success)
		{
			var tn = x.Groups[1].Value; var cols = Regex.Matches(m, @"\.(\w+)").Select(c => c.Groups[1].Value).ToList();
			var tb = Table(null, tn);
			if (tb?.PkName != null && tb.Cols.Where(c => c.Key).Select(c => c.Name).Order(IC).SequenceEqual(cols.Order(IC), IC))
				return new SqlErr(2627, $"Violation of PRIMARY KEY constraint '{tb.PkName}'. Cannot insert duplicate key in object 'dbo.{tb.Name}'.", 14);
			return new SqlErr(2601, $"Cannot insert duplicate key row in object 'dbo.{tn}' with unique index.", 14);
		}
		if ((x = Regex.Match(m, @"NOT NULL constraint failed: (\S+)\.(\S+)")).Success)
			return new SqlErr(515, $"Cannot insert the value NULL into column '{x.Groups[2].Value}', table '{Db}.dbo.{x.Groups[1].Value}'; column does not allow nulls. INSERT fails.");
		if ((x = Regex.Match(m, @"CHECK constraint failed: __(\w+)")).Success && x.Groups[1].Value != "len") return new SqlErr(220, $"Arithmetic overflow error for data type {x.Groups[1].Value}.");
		if (m.Contains("CHECK constraint failed")) return new SqlErr(8152, "String or binary data would be truncated.");
		if ((x = Regex.Match(m, @"(?:table|index|view|trigger) (\S+) already exists")).Success) return new SqlErr(2714, $"There is already an object named '{x.Groups[1].Value.Trim('"')}' in the database.");
		if ((x = Regex.Match(m, @"duplicate column name: (\S+)")).Success) return new SqlErr(2705, $"Column names in each table must be unique. Column name '{x.Groups[1].Value}' is specified more than once.");
		if ((x = Regex.Match(m, "near \"(.*?)\": syntax error")).Success) return new SqlErr(102, $"Incorrect syntax near '{x.Groups[1].Value}'.");
		if (m.Contains("incomplete input") || m.Contains("syntax error")) return new SqlErr(102, "Incorrect syntax near the end of the statement.");
		if ((x = Regex.Match(m, @"no such function: (\S+)")).Success) return new SqlErr(195, $"'{x.Groups[1].Value}' is not a recognized built-in function name.");
		if ((x = Regex.Match(m, @"wrong number of arguments to function (\w+)")).Success) return new SqlErr(174, $"The {x.Groups[1].Value} function requires a different number of arguments.");
		if (m.Contains("locked") || m.Contains("busy")) return new SqlErr(1222, "Lock request time out period exceeded.");
		return new SqlErr(50000, m);
	}

	static readonly Dictionary<string, int> Cmd = new(IC) { ["SELECT"] = 0xC1, ["INSERT"] = 0xC3, ["DELETE"] = 0xC4, ["UPDATE"] = 0xC5, ["WITH"] = 0xC1 };

	void Stmt(List<T> st, string text)
	{
		var t0 = st[0]; T t1 = st.Count > 1 ? st[1] : null;
		if (t0.Is("SET")) { Set(st); return; }
		if (t0.Is("BEGIN") && t1 != null && t1.Is("TRAN", "TRANSACTION")) { Begin(); DoneTok(0, 0, false); return; }
		if (t0.Is("COMMIT")) { Commit(); DoneTok(0, 0, false); return; }
		// ROLLBACK here always ends the whole transaction, even when it names a savepoint. In SQL
		// Server that rolls back only to the savepoint and keeps the transaction open.
		if (t0.Is("ROLLBACK")) { Rollback(); DoneTok(0, 0, false); return; }
		// These statements only produce a DONE token here and change nothing. In SQL Server, SAVE
		// TRANSACTION sets a savepoint and the others act on the server or its permissions.
		if (t0.Is("SAVE", "CHECKPOINT", "GRANT", "DENY", "REVOKE", "DBCC")) { DoneTok(0, 0, false); return; }
		if (t0.Is("PRINT")) { Msg(0, t1?.V ?? "", 0, true); return; }
		if (t0.Is("USE") && t1 != null)
		{
			// SQL Server lets USE switch databases inside an open transaction, but this stub
			// refuses, because Open disposes the SQLite connection that holds the transaction.
			if (TranCount > 0) throw new SqlErr(50000, "USE is not supported inside a transaction by this server.");
			var old = Db; Open(Dbs.Find(t1.V) ?? throw new SqlErr(911, $"Database '{t1.V}' does not exist. Make sure that the name is entered correctly."));
			Env(1, Db, old); Msg(5701, $"Changed database context to '{Db}'.", 0, true); DoneTok(0, 0, false); return;
		}
		if (t0.Is("EXEC", "EXECUTE")) { Exec(st); return; }
		if (t0.Is("CREATE", "ALTER", "DROP", "TRUNCATE")) { Ddl(st, text); DoneTok(0, 0, false); return; }
		if (Cmd.TryGetValue(t0.V, out var cmd) && t0.K == K.W) { Dml(st, cmd); return; }
		// In this stub these statements fail with error 50000 whenever they reach Stmt, where SQL
		// Server runs them.
		if (t0.Is("DECLARE", "IF", "WHILE", "RETURN", "RAISERROR", "MERGE", "BEGIN", "OPEN", "FETCH", "CLOSE", "DEALLOCATE"))
			throw new SqlErr(50000, $"'{t0.V.ToUpperInvariant()}' statements are not supported by this server yet.");
		throw new SqlErr(102, $"Incorrect syntax near '{t0.V}'.");
	}

	void Set(List<T> st)
	{
		// Only FMTONLY, NO_BROWSETABLE and NOCOUNT have an effect in this stub, and every other
		// SET option is accepted and ignored, while SQL Server applies them. Setting a variable
		// fails here.
		if (st.Count < 3 || st[1].K == K.Par) throw new SqlErr(50000, "Variables are not supported by this server yet.");
		bool on = st[^1].Is("ON");
		if (st[1].Is("FMTONLY")) fmtOnly = on;
		else if (st[1].Is("NO_BROWSETABLE")) browse = on;
		else if (st[1].Is("NOCOUNT")) noCount = on;
	}

	void Exec(List<T> st)
	{
		int i = 1; string rc = null;
		if (st.Count > 3 && st[1].K == K.Par && st[2].Op("=")) { rc = st[1].V; i = 3; }
		var nt = st.Skip(i).TakeWhile(x => x.Name || x.Op(".")).ToList();
		var name = string.Concat(nt.Select(x => x.V));
		var args = st.Where(x => x.K is K.Str or K.NStr).Select(x => x.V).ToList();
		var pn = name.NoDbo();
		if (pn.Eq("sp_rename"))
		{
			if (args.Count < 2) throw new SqlErr(201, "Procedure or function 'sp_rename' expects parameter '@newname', which was not supplied.");
			new Ddl(this).Rename(args[0], args[1], args.Count > 2 ? args[2] : null);
			Msg(15477, "Caution: Changing any part of an object name could break scripts and stored procedures.", 10, true);
			DoneTok(0, 0, false); return;
		}
		ExecProc(st, i + nt.Count, pn, rc);
	}

	void Ddl(List<T> st, string text)
	{
		var d = new Ddl(this);
		if (Tsql.IsModule(st, 0)) { d.Module(new Tr(this).Norm(st), text[st[0].P..]); return; }
		var n = new Tr(this).Norm(st);
		T w1 = n.Count > 1 ? n[1] : null;
		if (w1 == null) throw new SqlErr(102, $"Incorrect syntax near '{n[0].V}'.");
		if (w1.Is("DATABASE"))
		{
			if (TranCount > 0) throw new SqlErr(226, $"{n[0].V.ToUpperInvariant()} DATABASE statement not allowed within multi-statement transaction.");
			if (n[0].Is("CREATE")) Dbs.Create(n[2].V);
			else if (n[0].Is("DROP")) foreach (var x in n.Skip(2).Where(x => x.Name && !x.Is("IF", "EXISTS"))) Dbs.Drop(x.V);
			return;
		}
		if (w1.Is("TABLE") && !n[0].Is("TRUNCATE")) { if (n[0].Is("CREATE")) d.CreateTable(n); else if (n[0].Is("ALTER")) d.Alter(n); else d.DropTable(n); return; }
		if (n[0].Is("DROP") && w1.Is("PROC", "PROCEDURE", "FUNCTION")) { d.DropModule(n); return; }
		throw new SqlErr(102, $"Incorrect syntax near '{w1.V}'.");
	}

	void Dml(List<T> st, int cmd)
	{
		if (fmtOnly && cmd != 0xC1) return;
		var temps = new List<string>();
		try
		{
			var tr = new Tr(this); var n = tr.Norm(Tvf(st, temps));
			Run(tr.Dml(n), cmd == 0xC1 ? SelInfo.Parse(n, 0) : null, cmd);
		}
		finally { Drop(temps); }
	}

	static readonly bool trace = Environment.GetEnvironmentVariable("SQLSTUB_TRACE") == "1";
	public static void Trace(string m) { if (trace) Console.Error.WriteLine(m); }

	void Run(string sql, SelInfo info, int cmd)
	{
		if (trace) Console.Error.WriteLine($"[{Spid}:{Db}] {sql}");
		if (raw.sqlite3_prepare_v2(H, sql, out var stmt, out _) != raw.SQLITE_OK) throw Lite.Fail(H);
		using (stmt)
		{
			Bind(stmt);
			int nc = raw.sqlite3_column_count(stmt), rc;
			if (nc == 0)
			{
				if ((rc = raw.sqlite3_step(stmt)) != raw.SQLITE_DONE) throw Lite.Fail(H);
				RowCount = raw.sqlite3_changes(H);
				DoneTok(cmd, RowCount, !noCount);
				return;
			}
			var cols = Describe(stmt, nc, info);
			var rows = new List<object[]>();
			while (!fmtOnly && (rc = raw.sqlite3_step(stmt)) != raw.SQLITE_DONE)
			{
				if (rc != raw.SQLITE_ROW) throw Lite.Fail(H);
				var r = new object[nc];
				for (int i = 0; i < nc; i++) r[i] = Lite.Get(stmt, i);
				rows.Add(r);
			}
			Finish(cols, rows);
			var body = new Buf(); // rows are encoded first so a conversion error leaves no half result
			foreach (var r in rows) { body.U8(0xD1); for (int i = 0; i < nc; i++) Tds.Value(body, cols[i], r[i]); }
			Tds.ColMeta(o, cols);
			if (browse) Browse(cols);
			o.Raw(body.B.AsSpan(0, body.N));
			RowCount = rows.Count;
			DoneTok(0xC1, rows.Count, !noCount && !fmtOnly);
		}
	}

	void Bind(sqlite3_stmt stmt)
	{
		for (int i = 1; i <= raw.sqlite3_bind_parameter_count(stmt); i++)
		{
			var pn = raw.sqlite3_bind_parameter_name(stmt, i).utf8_to_string();
			if (!prm.TryGetValue(pn, out var p)) throw new SqlErr(137, $"Must declare the scalar variable \"{pn}\".");
			Lite.Bind(stmt, i, p.v);
		}
	}

	List<ColOut> Describe(sqlite3_stmt st, int nc, SelInfo info)
	{
		var cols = new List<ColOut>();
		int star = info == null || info.Stars > 1 ? -2 : info.Items.FindIndex(x => x.expr.Count > 0 && x.expr[^1].Op("*"));
		for (int i = 0; i < nc; i++)
		{
			var c = new ColOut { Name = raw.sqlite3_column_name(st, i).utf8_to_string() ?? "" };
			string tn = raw.sqlite3_column_table_name(st, i).utf8_to_string(), org = raw.sqlite3_column_origin_name(st, i).utf8_to_string();
			int item = star == -2 ? -1 : star == -1 ? (info.Items.Count == nc ? i : -1) : i < star ? i : i >= nc - (info.Items.Count - star - 1) ? info.Items.Count - (nc - i) : -1;
			var col = tn == null ? null : Table(raw.sqlite3_column_database_name(st, i).utf8_to_string(), tn) is Tbl tb ? (tb.Find(org), tb).ToTuple() : null;
			if (item >= 0 && item < info.Items.Count && info.Items[item].name is string nm) c.Name = nm;
			if (col?.Item1 != null)
			{
				var k = col.Item1;
				c.T = k.Type; c.Nullable = !k.NotNull; c.Ident = k.Ident; c.Key = k.Key; c.Table = col.Item2.Name; c.Base = k.Name;
				c.Schema = raw.sqlite3_column_database_name(st, i).utf8_to_string();
			}
			else
			{
				c.Expr = true;
				if (item >= 0 && item < info.Items.Count)
				{
					if (info.Items[item].name == null) c.Name = "";
					try { c.T = new Infer(this, info).Of(info.Items[item].expr); } catch (SqlErr) { }
				}
			}
			if (c.T != null) c.T = Tds.Sendable(c.T, c.Expr);
			cols.Add(c);
		}
		return cols;
	}

	/// <summary>Types not known from the schema come from the values; NOT NULL columns use fixed types.</summary>
	static void Finish(List<ColOut> cols, List<object[]> rows)
	{
		for (int i = 0; i < cols.Count; i++)
		{
			var c = cols[i];
			bool nulls = rows.Any(r => r[i] == null);
			if (c.T == null)
			{
				var vals = rows.Select(r => r[i]).Where(v => v != null).ToList();
				c.T = vals.Count == 0 ? TT.Of("int")
					: vals.All(v => v is long) ? TT.Of(vals.All(v => (long)v is >= int.MinValue and <= int.MaxValue) ? "int" : "bigint")
					: vals.All(v => v is long or double) ? TT.Of("float")
					: vals.All(v => v is byte[]) ? TT.Of("varbinary(max)")
					: TT.Of(vals.Any(v => Conv.Str(v).Length > 4000) ? "nvarchar(max)" : "nvarchar(4000)");
			}
			else if (c.T.B is "nvarchar" or "varchar" && c.T.L > 0 && rows.Any(r => r[i] != null && Conv.Str(r[i]).Length > c.T.L))
				c.T = TT.Of(c.T.B + "(max)");
			if (nulls) c.Nullable = true;
			c.Fixed = !c.Nullable && Tds.HasFixed(c.T);
		}
	}

	void Browse(List<ColOut> cols)
	{
		var tabs = cols.Where(c => !c.Expr).Select(c => c.Table).Distinct(IC).ToList();
		o.U8(0xA4); int at = o.N; o.U16(0);
		foreach (var t in tabs) { o.U8(1); o.UV(t); }
		o.Len16(at);
		o.U8(0xA5); at = o.N; o.U16(0);
		for (int i = 0; i < cols.Count; i++)
		{
			var c = cols[i]; bool diff = !c.Expr && c.Base != c.Name;
			o.U8(i + 1); o.U8(c.Expr ? 0 : tabs.FindIndex(t => t.Eq(c.Table)) + 1);
			o.U8((c.Expr ? 0x04 : 0) | (c.Key ? 0x08 : 0) | (diff ? 0x20 : 0));
			if (diff) o.BV(c.Base);
		}
		o.Len16(at);
	}
}
