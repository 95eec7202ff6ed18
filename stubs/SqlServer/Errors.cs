// Part of the SQL Server stand-in (see Program.cs): PostgreSQL's errors as SQL Server's numbers and messages.
using Npgsql;

namespace SqlServerStandIn
{
    static class Errors
    {
        public static SqlError From(PostgresException e, string sql)
        {
            string table = e.TableName, column = e.ColumnName, constraint = e.ConstraintName;
            // The object PostgreSQL names: "x" quoted, or a bare column reference (column f.sheetid does not exist).
            var named = System.Text.RegularExpressions.Regex.Match(e.MessageText, "\"([^\"]+)\"|^column ([^\"\\s]+) ");
            string quoted = named.Groups[1].Success ? named.Groups[1].Value : named.Groups[2].Value;
            // Unlike SQL Server, the deadlock message here carries no process number. Syntax and
            // unknown-function errors quote PostgreSQL's message text instead of the offending
            // token or name. The PRIMARY KEY, UNIQUE KEY or unique-index wording is picked from
            // the constraint's name, not from the kind of object. Any SQLSTATE not listed becomes
            // error 50000 with PostgreSQL's text.
            var error = e.SqlState switch
            {
                "42P01" => new SqlError(208, $"Invalid object name '{quoted}'."),
                "42703" => new SqlError(207, $"Invalid column name '{quoted}'."),
                "23505" => constraint != null && (constraint.StartsWith("pk", StringComparison.OrdinalIgnoreCase) || constraint.EndsWith("_pkey") || constraint.StartsWith("uq", StringComparison.OrdinalIgnoreCase))
                    ? new SqlError(2627, $"Violation of {(constraint.StartsWith("uq", StringComparison.OrdinalIgnoreCase) ? "UNIQUE KEY" : "PRIMARY KEY")} constraint '{constraint}'. Cannot insert duplicate key in object 'dbo.{table}'. {e.Detail}", 14)
                    : new SqlError(2601, $"Cannot insert duplicate key row in object 'dbo.{table}' with unique index '{constraint}'. {e.Detail}", 14),
                "23503" => new SqlError(547, $"The statement conflicted with the FOREIGN KEY constraint \"{constraint}\". The conflict occurred in table \"dbo.{table}\".", 16, 0),
                "23514" => new SqlError(547, $"The statement conflicted with the CHECK constraint \"{constraint}\". The conflict occurred in table \"dbo.{table}\".", 16, 0),
                "23502" => new SqlError(515, $"Cannot insert the value NULL into column '{column}', table '{table}'; column does not allow nulls. INSERT fails.", 16, 2),
                "22001" => new SqlError(8152, "String or binary data would be truncated.", 16, 14),
                "40P01" or "40001" => new SqlError(1205, "Transaction (Process ID) was deadlocked on lock resources with another process and has been chosen as the deadlock victim. Rerun the transaction.", 13, 51),
                "3D000" => new SqlError(911, $"Database '{quoted}' does not exist. Make sure that the name is entered correctly."),
                "42P04" => new SqlError(1801, $"Database '{quoted}' already exists. Choose a different database name."),
                "42P07" or "42710" => new SqlError(2714, $"There is already an object named '{quoted}' in the database."),
                "22012" => new SqlError(8134, "Divide by zero error encountered."),
                "22P02" or "22007" or "22008" => new SqlError(245, "Conversion failed: " + e.MessageText),
                "22003" => new SqlError(8115, "Arithmetic overflow error: " + e.MessageText),
                "42883" => new SqlError(195, $"'{e.MessageText}' is not a recognized built-in function name."),
                "42601" => new SqlError(102, "Incorrect syntax: " + e.MessageText, 15),
                "55P03" => new SqlError(1222, "Lock request time out period exceeded."),
                "57014" => new SqlError(3617, "The query was canceled.", 11),
                "25P02" => new SqlError(3930, "The current transaction cannot be committed and cannot support operations that write to the log file. Roll back the transaction."),
                "28P01" or "28000" => new SqlError(18456, "Login failed.", 14),
                "42501" => new SqlError(229, "The permission was denied: " + e.MessageText, 14),
                _ => new SqlError(50000, e.MessageText)
            };
            string statement = System.Text.RegularExpressions.Regex.Replace(sql ?? "", @"\s+", " ");
            Program.Log($"PostgreSQL {e.SqlState} {e.MessageText} -> {error.Number}: {(statement.Length > 300 ? statement[..300] + " …" : statement)}");
            return error;
        }
    }
}
