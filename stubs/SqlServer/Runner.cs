// Part of the SQL Server stand-in (see Program.cs): runs a batch.
namespace SqlServerStandIn
{
    sealed class Runner
    {
        public static string SetupSql => "";
        readonly Session _s;
        readonly TokenWriter _w;
        public Runner(Session s, TokenWriter w) { _s = s; _w = w; }

        public void RunBatch(string text)
        {
            try
            {
                var r = _s.Run(null, text, null);
                Send(r, 0xFD);
                _w.Done(0xFD, Tds.DoneFinal, 0, 0);
            }
            catch (SqlError e)
            {
                _s.Error(_w, e);
                _w.Done(0xFD, Tds.DoneError, 0, 0);
            }
        }

        void Send(PgResult r, byte done)
        {
            if (r.Columns != null)
            {
                _w.ColMetadata(r.Columns);
                foreach (var row in r.Rows) _w.Row(r.Columns, row);
            }
            _w.Done(done, (ushort)(Tds.DoneMore | (r.Affected >= 0 && !_s.NoCount ? Tds.DoneCount : 0)), 0xC1, Math.Max(0, r.Affected));
        }
    }
}
