// Part of the SQL Server stand-in (see Program.cs): what the batch runner and the T-SQL to PostgreSQL generator
// hand each other. The runner parses a batch with ScriptDom, runs control flow and variables itself, and asks
// the generator for the PostgreSQL text of each query, data or DDL statement.
using Microsoft.SqlServer.TransactSql.ScriptDom;

namespace SqlServerStandIn.Translation
{
    /// <summary>What the generator may ask of the session while it translates.</summary>
    public sealed class TranslationContext
    {
        /// <summary>The session's SQL Server database (USE / Initial Catalog).</summary>
        public string CurrentDatabase { get; set; }
        /// <summary>SQL type of each variable or parameter in scope (key with its '@', case-insensitive), e.g. "int", "nvarchar(50)".</summary>
        public IDictionary<string, string> Variables { get; } = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        /// <summary>Table variables in scope (with '@'), kept as session temp tables.</summary>
        public ISet<string> TableVariables { get; } = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
    }

    /// <summary>One PostgreSQL statement to run.</summary>
    public sealed class PgCommand
    {
        public string Sql { get; set; }
        /// <summary>Variable names (with '@') bound in order to $1..$n.</summary>
        public List<string> Parameters { get; } = new List<string>();
        /// <summary>For SELECT @a = x, @b = y …: the variables that the last row's columns are assigned to, in order.</summary>
        public List<string> AssignVariables { get; } = new List<string>();
        /// <summary>True when the statement gives a result set to send to the client.</summary>
        public bool ReturnsRows { get; set; }
        /// <summary>Another database of the server that the statement reads or writes (three-part names); null for the current one.</summary>
        public string TargetDatabase { get; set; }
        /// <summary>Result column names as the T-SQL statement gives them, where PostgreSQL would lose their case; null to keep PostgreSQL's.</summary>
        public List<string> ColumnNames { get; set; }
        /// <summary>Aliases written beside a * in the select list (ColumnNames null): their result columns answer as written.</summary>
        public List<string> StarAliases { get; set; }
        /// <summary>Per result column, the table and column of an ISNULL(column, …) over the one table of the FROM (else null):
        /// the result answers in the column's declared type.</summary>
        public List<(string Table, string Column)> IsNullColumns { get; set; }
    }

    /// <summary>A construct the stand-in does not translate: answered with SQL Server's error number for it.</summary>
    public sealed class UnsupportedSqlException : Exception
    {
        public int Number { get; }
        public string Construct { get; }
        public UnsupportedSqlException(int number, string construct, string message) : base(message)
        {
            Number = number;
            Construct = construct;
        }
    }
}
