// Stands in for DevExpress DevExpress.DataAccess.Sql: a designed SQL data source. Fill runs each select query (columns of one
// table, as designed) over the named connection string and relates the results; binding reads the filled data set.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Configuration;
using System.Data;
using System.Data.SqlClient;
using System.Linq;

namespace DevExpress.DataAccess.Sql
{
    public class SqlDataSource : Component, IListSource
    {
        DataSet result;

        public SqlDataSource() { }
        public SqlDataSource(IContainer container) { container?.Add(this); }
        public SqlDataSource(string connectionName) { ConnectionName = connectionName; }

        public string Name { get; set; } = "";
        public string ConnectionName { get; set; } = "";
        public SqlQueryCollection Queries { get; } = new SqlQueryCollection();
        public List<MasterDetailInfo> Relations { get; } = new List<MasterDetailInfo>();
        public string ResultSchemaSerializable { get; set; } = "";
        public DataSet Result => result;

        /// <summary>The connection string named by ConnectionName in the application's configuration.</summary>
        string ConnectionString()
        {
            var cs = ConfigurationManager.ConnectionStrings[(ConnectionName ?? "").Trim()];
            if (cs == null) throw new InvalidOperationException("No connection string named '" + ConnectionName + "' is configured");
            return cs.ConnectionString;
        }

        public void Fill()
        {
            var ds = new DataSet(Name);
            // Every query goes through SqlClient, so only SQL Server can be reached, whereas
            // DevExpress chooses the data provider from the connection's parameters.
            using (var conn = new SqlConnection(ConnectionString()))
            {
                foreach (var q in Queries.OfType<SelectQuery>())
                {
                    using (var da = new SqlDataAdapter(q.GetSql(), conn)) da.Fill(ds, q.Name);
                }
            }
            foreach (var r in Relations)
            {
                if (!ds.Tables.Contains(r.MasterQueryName) || !ds.Tables.Contains(r.DetailQueryName)) continue;
                var parents = r.KeyColumns.Select(k => ds.Tables[r.MasterQueryName].Columns[k.ParentKeyColumn]).ToArray();
                var children = r.KeyColumns.Select(k => ds.Tables[r.DetailQueryName].Columns[k.NestedKeyColumn]).ToArray();
                ds.Relations.Add(string.IsNullOrEmpty(r.Name) ? r.MasterQueryName + r.DetailQueryName : r.Name, parents, children, false);
            }
            result = ds;
        }

        bool IListSource.ContainsListCollection => true;
        IList IListSource.GetList() { if (result == null) Fill(); return ((IListSource)result).GetList(); }
    }

    public abstract class SqlQuery
    {
        public string Name { get; set; } = "";
    }

    public class SqlQueryCollection : List<SqlQuery>
    {
        public SqlQuery this[string name] => this.FirstOrDefault(q => q.Name == name);
    }

    public class SelectQuery : SqlQuery
    {
        public SelectQuery() { }
        public SelectQuery(string name) { Name = name; }
        public List<Column> Columns { get; } = new List<Column>();
        public List<Table> Tables { get; } = new List<Table>();
        public string MetaSerializable { get; set; } = "";

        /// <summary>SELECT of the designed columns from the designed table.</summary>
        internal string GetSql()
        {
            // The statement is built from the first table and the listed columns alone, so any
            // joins, filter, grouping or sorting that a DevExpress SelectQuery can hold never
            // reach the SQL.
            var table = Tables.FirstOrDefault();
            if (table == null) throw new InvalidOperationException("Query " + Name + " names no table");
            string cols = Columns.Count == 0 ? "*" : string.Join(", ", Columns.Select(c => "[" + (c.Expression?.ColumnName ?? "") + "]" + (string.IsNullOrEmpty(c.Alias) ? "" : " AS [" + c.Alias + "]")));
            return "SELECT " + cols + " FROM [" + table.Name + "]";
        }
    }

    public class Table
    {
        public string Name { get; set; } = "";
        public string Alias { get; set; }
    }

    public class Column
    {
        public ColumnExpression Expression { get; set; }
        public string Alias { get; set; }
    }

    public class ColumnExpression
    {
        public string ColumnName { get; set; } = "";
        public Table Table { get; set; }
    }

    public class MasterDetailInfo
    {
        public string Name { get; set; } = "";
        public string MasterQueryName { get; set; } = "";
        public string DetailQueryName { get; set; } = "";
        public List<RelationColumnInfo> KeyColumns { get; } = new List<RelationColumnInfo>();
    }

    public class RelationColumnInfo
    {
        public string ParentKeyColumn { get; set; } = "";
        public string NestedKeyColumn { get; set; } = "";
    }
}
