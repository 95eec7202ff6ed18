// Part of the SQL Server stand-in (see Program.cs): RPC requests (sp_executesql, sp_prepexec, procedures) and bulk load.
namespace SqlServerStandIn
{
    sealed partial class Session
    {
        void Rpc(byte[] data, TokenWriter w)
        {
            Error(w, new SqlError(2812, "Could not find stored procedure."));
            w.Done(0xFE, Tds.DoneError, 0, 0);
        }

        void BulkLoad(byte[] data, TokenWriter w)
        {
            Error(w, new SqlError(4022, "Bulk load data was expected but not sent. The batch will be terminated."));
            w.Done(0xFD, Tds.DoneError, 0, 0);
        }
    }
}
