/*
 * Keeps one open SQLite connection and runs statement text on it, either with no result through
 * Run or into a DataTable through GetInTable. The constructor opens the connection and binds a
 * custom function to it. The connection stays open until Dispose, so every command created here
 * shares it and the function. Each command gets the same timeout and any parameters given. SQLite
 * errors come back as a plain Exception holding the first line of the message and the full query.
 */
using System;
using System.Data;
using System.Data.SQLite;
using System.Linq;

namespace LorviLin.SQLiteWrapper.Wrapper
{
    internal class SQLiteWrapper : IDisposable
    {
        private readonly SQLiteConnection _connection;
        private const int DefaultQueryTimeoutInSeconds = 5;
        private readonly int _queryTimeoutInSeconds;

        internal SQLiteWrapper(string connectionString, int queryTimeout= DefaultQueryTimeoutInSeconds)
        {
            _queryTimeoutInSeconds = queryTimeout;
            _connection = new SQLiteConnection(connectionString);
            _connection.Open();
            BindFunction(_connection, new NormalizeComparisonSQLiteFunction());
        }

        /// <summary>
        /// Reads the SQLiteFunctionAttribute, which holds the name and argument count the function
        /// is registered under; a function type with no such attribute is rejected before any
        /// binding.
        /// </summary>
        private static void BindFunction(SQLiteConnection connection, SQLiteFunction function)
        {
            var attributes = function.GetType().GetCustomAttributes(typeof(SQLiteFunctionAttribute), true).Cast<SQLiteFunctionAttribute>().ToArray();
            if (attributes.Length == 0)
            {
                throw new InvalidOperationException("SQLiteFunction doesn't have SQLiteFunctionAttribute");
            }
            connection.BindFunction(attributes[0], function);
        }

        /// <summary>
        /// The transaction belongs to the shared connection, so commands run here afterwards take
        /// part in it until it is committed or rolled back.
        /// </summary>
        internal SQLiteTransaction BeginTransaction()
        {
            return _connection.BeginTransaction();
        }

        internal void Run(string query, params SQLiteParameter[] parameters)
        {
            using (var command = CreateSqlitecommand(query, parameters))
            {
                try
                {
                    command.ExecuteNonQuery();
                }
                catch (SQLiteException ex)
                {
                    // Only SQLiteException is wrapped, and the new exception does not carry the
                    // original as InnerException.
                    throw new Exception(GetExceptionMessage(query, ex));

                }
            }
        }

        internal DataTable GetInTable(string query)
        {
            return GetInTable(query, null);
        }

        /// <summary>
        /// parameters may be null, which the one-argument overload passes.
        /// </summary>
        internal DataTable GetInTable(string query, SQLiteParameter[] parameters)
        {
            using (var command = CreateSqlitecommand(query, parameters))
            {
                using (var adapter = new SQLiteDataAdapter(command))
                {
                    var resultTable = new DataTable();
                    try
                    {
                        adapter.Fill(resultTable);
                        return resultTable;
                    }
                    catch (SQLiteException ex)
                    {
                        throw new Exception(GetExceptionMessage(query, ex));
                    }
                }
            }
        }

        private SQLiteCommand CreateSqlitecommand(string query, params SQLiteParameter[] parameters)
        {
            var command = new SQLiteCommand(query, _connection)
            {
                CommandTimeout = _queryTimeoutInSeconds
            };
            // A null array adds no parameters; Run called without parameters passes an empty array
            // through params.
            if (parameters != null)
            {
                command.Parameters.AddRange(parameters);
            }
            return command;
        }




        private static string GetExceptionMessage(string query, SQLiteException ex)
        {
            // Splits on CRLF or LF and keeps only the first line; for example, a message "A\nB"
            // becomes "A", then a new line, then "Query: " and the query.
            return ex.Message.Split(new[] { "\r\n", "\n" }, StringSplitOptions.None)[0] + Environment.NewLine + "Query: " + query;
        }

        /// <summary>
        /// Disposing the connection closes it, so no command can be run through this wrapper
        /// afterwards.
        /// </summary>
        public void Dispose()
        {
            _connection.Dispose();
        }


    }
}
