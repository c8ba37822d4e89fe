using System;
using System.Collections.Generic;
using System.Data;
using System.Text;
using Npgsql;

namespace PSVCore
{
	/// <summary>
	/// The product edition that runs; it opens the edition's database.
	/// </summary>
	public abstract class EditionOption
	{
		public static EditionOption Current { get; set; }

		protected abstract string ConnectionString { get; }

		public static PsvDatabase NewPsvDatabase()
		{
			if (Current == null)
				throw new ApplicationException("Edition is not set: no database.");
			return new PsvDatabase(Current.ConnectionString);
		}
	}

	/// <summary>
	/// One database connection; a query started by DotSql...GetReader is read here with Read and the Read* methods.
	/// </summary>
	public class PsvDatabase : IDisposable
	{
		internal readonly NpgsqlConnection conn;
		NpgsqlDataReader reader;

		public PsvDatabase(string connectionString)
		{
			conn = new NpgsqlConnection(connectionString);
			conn.Open();
		}

		public DotSqlBuilder DotSql
		{
			get
			{
				CloseReader();
				return new DotSqlBuilder(this);
			}
		}

		internal void CloseReader()
		{
			if (reader != null) reader.Dispose();
			reader = null;
		}

		internal void SetReader(NpgsqlDataReader r)
		{
			CloseReader();
			reader = r;
		}

		internal NpgsqlCommand Command(string sql, IDictionary<string, object> parameters)
		{
			CloseReader();
			var cmd = new NpgsqlCommand(sql, conn);
			if (parameters != null)
				foreach (var p in parameters) cmd.Parameters.AddWithValue(p.Key, p.Value ?? DBNull.Value);
			return cmd;
		}

		public int Execute(string sql, IDictionary<string, object> parameters)
		{
			using (var cmd = Command(sql, parameters)) return cmd.ExecuteNonQuery();
		}

		public bool Read()
		{
			return reader != null && reader.Read();
		}

		object Value(string name)
		{
			object v = reader[name];
			return v == DBNull.Value ? null : v;
		}

		public string ReadStrE(string name)
		{
			return ReadStrN(name) ?? "";
		}

		public string ReadStrN(string name)
		{
			object v = Value(name);
			return v == null ? null : Convert.ToString(v);
		}

		public string ReadStrN(DbField field)
		{
			return ReadStrN(field.name);
		}

		public int ReadInt0(string name)
		{
			object v = Value(name);
			return v == null ? 0 : Convert.ToInt32(v);
		}

		public void Dispose()
		{
			CloseReader();
			conn.Dispose();
		}
	}

	/// <summary>
	/// SQL written as a chain of words; values go in as parameters.
	/// </summary>
	public class DotSqlBuilder
	{
		readonly PsvDatabase db;
		readonly StringBuilder sql = new StringBuilder();
		readonly Dictionary<string, object> parameters = new Dictionary<string, object>();

		internal DotSqlBuilder(PsvDatabase db)
		{
			this.db = db;
		}

		DotSqlBuilder Add(string s)
		{
			sql.Append(s);
			return this;
		}

		public DotSqlBuilder Select { get { return Add("SELECT"); } }
		public DotSqlBuilder All { get { return Add(" *"); } }
		public DotSqlBuilder From { get { return Add(" FROM"); } }
		public DotSqlBuilder Where { get { return Add(" WHERE"); } }
		public DotSqlBuilder EQ { get { return Add(" ="); } }
		public DotSqlBuilder And { get { return Add(" AND"); } }
		public DotSqlBuilder Or { get { return Add(" OR"); } }
		public DotSqlBuilder OrderBy { get { return Add(" ORDER BY"); } }
		public DotSqlBuilder Desc { get { return Add(" DESC"); } }

		public DotSqlBuilder Fld(string name) { return Add(" " + name); }
		public DotSqlBuilder Tbl(string name) { return Add(" " + name); }
		public DotSqlBuilder Int(int i) { return Add(" " + i); }
		public DotSqlBuilder AddSql(string s) { return Add(s); }

		public DotSqlBuilder Val(string value)
		{
			string name = "p" + parameters.Count;
			parameters[name] = value;
			return Add(" @" + name);
		}

		public override string ToString()
		{
			return sql.ToString();
		}

		public void GetReader()
		{
			db.SetReader(db.Command(sql.ToString(), parameters).ExecuteReader());
		}

		public void Fill(DataTable dt)
		{
			using (var cmd = db.Command(sql.ToString(), parameters))
			using (var da = new NpgsqlDataAdapter(cmd))
				da.Fill(dt);
		}
	}

	public class DbField
	{
		public string name;
		public string type;

		public DbField(string name, string type)
		{
			this.name = name;
			this.type = type;
		}
	}

	public class DbFieldList : List<DbField>
	{
		public IEnumerable<DbField> Values { get { return this; } }
	}

	/// <summary>
	/// A table: its name and fields, created where missing.
	/// </summary>
	public class DbTable
	{
		public string name;
		public DbFieldList Fields = new DbFieldList();

		public DbTable(string name, params DbField[] fields)
		{
			this.name = name;
			Fields.AddRange(fields);
		}

		public void CreateOrUpdate(PsvDatabase db)
		{
			db.Execute("CREATE TABLE IF NOT EXISTS " + name + " (" + Fields[0].name + " " + Fields[0].type + ")", null);
			foreach (var f in Fields)
				db.Execute("ALTER TABLE " + name + " ADD COLUMN IF NOT EXISTS " + f.name + " " + f.type, null);
		}
	}
}
