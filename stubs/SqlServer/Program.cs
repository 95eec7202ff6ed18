// Stand-in for SQL Server, which can't be had on these machines: a program that listens on the loopback address
// as SQL Server does, speaks TDS to SqlClient and hands each database and statement to PostgreSQL.
namespace SqlServerStandIn
{
    public static class Program
    {
        public static int Main(string[] args)
        {
            Console.Error.WriteLine("not started yet");
            return 1;
        }
    }
}
