// Stand-in for Microsoft's SQL Server Compact client (System.Data.SqlServerCe), which runs on
// Windows only. It hands the work on to Mono's Mono.Data.Sqlite, with only what the programs
// call: the .sdf files here are SQLite files, not encrypted, so the password is left aside.
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.IO;
using System.Text.RegularExpressions;
using Mono.Data.Sqlite;

namespace System.Data.SqlServerCe
{
	public class SqlCeConnection : IDisposable
	{
		internal readonly SqliteConnection Sqlite;

		/// <summary>Reads "DataSource = path;" from the connection string; a missing file is not created.</summary>
		public SqlCeConnection(string connectionString)
		{
			string path = "";
			foreach (string part in connectionString.Split(';'))
			{
				string[] pair = part.Split(new[] { '=' }, 2);
				if (pair.Length == 2 && pair[0].Replace(" ", "").Equals("DataSource", StringComparison.OrdinalIgnoreCase))
					path = pair[1].Trim().Replace('\\', Path.DirectorySeparatorChar);
			}
			Sqlite = new SqliteConnection("Data Source=" + path + ";FailIfMissing=True");
		}

		public ConnectionState State
		{
			get { return Sqlite.State; }
		}

		public void Open()
		{
			SqlCeException.Wrap(() => Sqlite.Open());
		}

		public void Close()
		{
			Sqlite.Close();
		}

		public void Dispose()
		{
			Sqlite.Dispose();
		}
	}

	public class SqlCeParameter
	{
		public string ParameterName;
		public object Value;

		/// <summary>A name starting with @ binds by name; any other binds to the next ? marker.</summary>
		public SqlCeParameter(string name, object value)
		{
			ParameterName = name;
			Value = value;
		}
	}

	public class SqlCeCommand : IDisposable
	{
		private readonly string text;
		private readonly SqlCeConnection connection;
		public readonly List<SqlCeParameter> Parameters = new List<SqlCeParameter>();

		public SqlCeCommand()
		{
		}

		public SqlCeCommand(string text, SqlCeConnection connection)
		{
			this.text = text;
			this.connection = connection;
		}

		private SqliteCommand Build()
		{
			// SQL CE took "INSERT Table(...)" without INTO.
			var cmd = new SqliteCommand(Regex.Replace(text, @"^\s*INSERT\s+(?!INTO\b)", "INSERT INTO ", RegexOptions.IgnoreCase), connection.Sqlite);
			foreach (SqlCeParameter p in Parameters)
			{
				var sp = new SqliteParameter();
				if (p.ParameterName.StartsWith("@")) sp.ParameterName = p.ParameterName;
				sp.Value = p.Value;
				cmd.Parameters.Add(sp);
			}
			return cmd;
		}

		/// <summary>The rows are read at once, so the reader outlives the command and holds no lock.</summary>
		public SqlCeDataReader ExecuteReader()
		{
			SqlCeDataReader result = null;
			SqlCeException.Wrap(() =>
			{
				using (SqliteCommand cmd = Build())
				using (SqliteDataReader reader = cmd.ExecuteReader())
					result = new SqlCeDataReader(reader);
			});
			return result;
		}

		public int ExecuteNonQuery()
		{
			int count = 0;
			SqlCeException.Wrap(() =>
			{
				using (SqliteCommand cmd = Build())
					count = cmd.ExecuteNonQuery();
			});
			return count;
		}

		public void Dispose()
		{
		}
	}

	public class SqlCeDataReader : IDisposable
	{
		private readonly List<object[]> rows = new List<object[]>();
		private readonly Dictionary<string, int> ordinals = new Dictionary<string, int>(StringComparer.OrdinalIgnoreCase);
		private int current = -1;
		private bool closed;

		internal SqlCeDataReader(SqliteDataReader reader)
		{
			for (int i = reader.FieldCount - 1; i >= 0; i--)
				ordinals[reader.GetName(i)] = i;
			while (reader.Read())
			{
				var row = new object[reader.FieldCount];
				reader.GetValues(row);
				for (int i = 0; i < row.Length; i++)
				{
					// SQL CE gives its int columns as Int32.
					if (row[i] is long && (long)row[i] >= int.MinValue && (long)row[i] <= int.MaxValue)
						row[i] = (int)(long)row[i];
				}
				rows.Add(row);
			}
		}

		public bool Read()
		{
			if (closed || current >= rows.Count) return false;
			current++;
			return current < rows.Count;
		}

		public object this[int ordinal]
		{
			get { return rows[current][ordinal]; }
		}

		public object this[string name]
		{
			get
			{
				int ordinal;
				if (!ordinals.TryGetValue(name, out ordinal)) throw new IndexOutOfRangeException(name);
				return rows[current][ordinal];
			}
		}

		public bool IsClosed
		{
			get { return closed; }
		}

		public void Close()
		{
			closed = true;
		}

		public void Dispose()
		{
			closed = true;
		}
	}

	public class SqlCeException : DbException
	{
		public SqlCeException(string message, Exception inner) : base(message, inner)
		{
		}

		internal static void Wrap(Action action)
		{
			try
			{
				action();
			}
			catch (SqliteException e)
			{
				throw new SqlCeException(e.Message, e);
			}
		}
	}
}
