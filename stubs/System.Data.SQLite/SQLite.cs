// Stand-in for System.Data.SQLite, the ADO.NET provider for SQLite, whose served package opens no
// keyed file on Linux and has no Arm native. It holds only the types and members the program calls,
// written from those callers, and hands the work on to Microsoft.Data.Sqlite over SQLite3 Multiple
// Ciphers (SQLite3MC.PCLRaw), which keys a file from "password=" in the connection string.
using Microsoft.Data.Sqlite;

namespace System.Data.SQLite
{
    /// <summary>Result codes of SQLite; the callers compare their codes with Ok.</summary>
    public enum SQLiteErrorCode
    {
        Ok = 0
    }

    /// <summary>A failure reported by SQLite, with its result code.</summary>
    public class SQLiteException : Exception
    {
        public SQLiteException(int errorCode, string message) : base(message)
        {
            ErrorCode = errorCode;
        }

        public int ErrorCode { get; }

        internal static T Run<T>(Func<T> work)
        {
            try
            {
                return work();
            }
            catch (SqliteException e)
            {
                throw new SQLiteException(e.SqliteErrorCode, e.Message);
            }
        }

        internal static void Run(Action work)
        {
            Run(() => { work(); return 0; });
        }
    }

    /// <summary>A connection to one database file, keyed when the connection string holds a password.</summary>
    public class SQLiteConnection : IDisposable
    {
        internal readonly SqliteConnection Inner;
        internal SQLiteTransaction Pending;

        static SQLiteConnection()
        {
            SQLitePCL.Batteries_V2.Init();
        }

        public SQLiteConnection(string connectionString)
        {
            var builder = new SqliteConnectionStringBuilder(connectionString);
            // The callers build Windows paths. Under Mono, MONO_IOMAP maps their backslashes for the
            // managed file calls; the native library gets the same mapping here.
            if (IO.Path.DirectorySeparatorChar == '/' && Environment.GetEnvironmentVariable("MONO_IOMAP") != null)
            {
                builder.DataSource = builder.DataSource.Replace('\\', '/');
            }
            Inner = new SqliteConnection(builder.ToString());
        }

        public ConnectionState State => Inner.State;

        public void Open()
        {
            SQLiteException.Run(() => Inner.Open());
        }

        public void Close()
        {
            Pending = null;
            Inner.Close();
        }

        public SQLiteTransaction BeginTransaction()
        {
            Pending = new SQLiteTransaction(this, SQLiteException.Run(() => Inner.BeginTransaction()));
            return Pending;
        }

        /// <summary>
        /// Rekeys the open file with the new password; an empty one leaves it plain. A rekey cannot run
        /// inside a transaction, so a pending one is committed first and then begun anew.
        /// </summary>
        public void ChangePassword(string newPassword)
        {
            SQLiteException.Run(() =>
            {
                var pending = Pending;
                pending?.Inner.Commit();
                using (var command = Inner.CreateCommand())
                {
                    command.CommandText = "SELECT quote($password)";
                    command.Parameters.AddWithValue("$password", newPassword ?? "");
                    command.CommandText = "PRAGMA rekey = " + (string)command.ExecuteScalar();
                    command.Parameters.Clear();
                    command.ExecuteNonQuery();
                }
                if (pending != null)
                {
                    pending.Inner = Inner.BeginTransaction();
                }
            });
            // Pooled connections still hold the old key.
            SqliteConnection.ClearAllPools();
        }

        public void Dispose()
        {
            Close();
            Inner.Dispose();
        }
    }

    /// <summary>A transaction on a connection; commands run in it while it is set on them.</summary>
    public class SQLiteTransaction
    {
        private readonly SQLiteConnection _connection;
        internal SqliteTransaction Inner;

        internal SQLiteTransaction(SQLiteConnection connection, SqliteTransaction inner)
        {
            _connection = connection;
            Inner = inner;
        }

        public void Commit()
        {
            SQLiteException.Run(() => Inner.Commit());
            Finish();
        }

        public void Rollback()
        {
            SQLiteException.Run(() => Inner.Rollback());
            Finish();
        }

        private void Finish()
        {
            if (_connection.Pending == this)
            {
                _connection.Pending = null;
            }
        }
    }

    /// <summary>A parameter of a command, bound by name.</summary>
    public class SQLiteParameter
    {
        internal readonly SqliteParameter Inner;

        internal SQLiteParameter(SqliteParameter inner)
        {
            Inner = inner;
        }

        /// <summary>The value to bind; Nothing binds NULL.</summary>
        public object Value
        {
            get => Inner.Value == DBNull.Value ? null : Inner.Value;
            set => Inner.Value = value ?? DBNull.Value;
        }
    }

    /// <summary>The parameters of a command.</summary>
    public class SQLiteParameterCollection
    {
        private readonly SqliteParameterCollection _inner;

        internal SQLiteParameterCollection(SqliteParameterCollection inner)
        {
            _inner = inner;
        }

        public SQLiteParameter Add(string parameterName, DbType dbType)
        {
            var parameter = new SqliteParameter { ParameterName = parameterName, DbType = dbType, Value = DBNull.Value };
            // A name added again binds the later value, as callers add their values anew for each row.
            if (_inner.Contains(parameterName)) _inner.RemoveAt(parameterName);
            _inner.Add(parameter);
            return new SQLiteParameter(parameter);
        }

        public void Clear()
        {
            _inner.Clear();
        }
    }

    /// <summary>An SQL statement run on a connection, in the transaction set on it.</summary>
    public class SQLiteCommand : IDisposable
    {
        private readonly SqliteCommand _inner = new SqliteCommand();
        private SQLiteConnection _connection;
        private SQLiteDataReader _reader;

        public SQLiteCommand()
        {
            Parameters = new SQLiteParameterCollection(_inner.Parameters);
        }

        public SQLiteCommand(SQLiteConnection connection) : this()
        {
            Connection = connection;
        }

        public SQLiteConnection Connection
        {
            get => _connection;
            set
            {
                _connection = value;
                _inner.Connection = value?.Inner;
            }
        }

        public SQLiteTransaction Transaction { get; set; }

        public string CommandText
        {
            get => _inner.CommandText;
            set
            {
                CloseReader();
                _inner.CommandText = value;
            }
        }

        public SQLiteParameterCollection Parameters { get; }

        public int ExecuteNonQuery()
        {
            Prepare();
            return SQLiteException.Run(() => _inner.ExecuteNonQuery());
        }

        public object ExecuteScalar()
        {
            Prepare();
            return SQLiteException.Run(() => _inner.ExecuteScalar());
        }

        public SQLiteDataReader ExecuteReader()
        {
            Prepare();
            _reader = new SQLiteDataReader(SQLiteException.Run(() => _inner.ExecuteReader()));
            return _reader;
        }

        // A reader left open by the caller is closed when the command runs again. The command runs
        // in the transaction pending on its connection, as a rekey may have renewed it.
        private void Prepare()
        {
            CloseReader();
            _inner.Transaction = _connection?.Pending?.Inner;
        }

        private void CloseReader()
        {
            _reader?.Close();
            _reader = null;
        }

        public void Dispose()
        {
            CloseReader();
            _inner.Dispose();
        }
    }

    /// <summary>The rows a query returns, read forward one at a time.</summary>
    public class SQLiteDataReader : IDisposable
    {
        private readonly SqliteDataReader _inner;

        internal SQLiteDataReader(SqliteDataReader inner)
        {
            _inner = inner;
        }

        private bool _past;

        /// <summary>False once Read has gone past the last row: the callers read in a loop that
        /// ends on HasRows.</summary>
        public bool HasRows => !_past && _inner.HasRows;

        public int FieldCount => _inner.FieldCount;

        public object this[int i] => SQLiteException.Run(() => _inner.GetValue(i));

        public object this[string name] => SQLiteException.Run(() => _inner.GetValue(_inner.GetOrdinal(name)));

        public bool Read()
        {
            _past = !SQLiteException.Run(() => _inner.Read());
            return !_past;
        }

        public string GetName(int i)
        {
            return _inner.GetName(i);
        }

        public bool IsDBNull(int i)
        {
            return SQLiteException.Run(() => _inner.IsDBNull(i));
        }

        public bool IsClosed => _inner.IsClosed;

        public void Close()
        {
            _inner.Close();
        }

        public void Dispose()
        {
            _inner.Dispose();
        }
    }
}
