using System;

namespace TaldeTra
{
    // Callback types of the taldeTra.dll imports, matching the form's handlers that are passed as them.
    // The arrival, touch and reader callbacks are never registered here (always passed as null), so their
    // parameters follow the sibling callbacks.
    public delegate void TALLETRA_DEVCHANGECALLBACK(int type, int idx, int dbt, IntPtr userData);
    public delegate void TALLETRA_ATTACHCALLBAK(IntPtr video, int videoId, IntPtr view, int viewId, IntPtr userData);
    public delegate void TALLETRA_IDCARDCHANGECALLBACK(int ret, IntPtr userData);
    public delegate void TALLETRA_MOVEDETECCALLBACK(IntPtr video, int id, IntPtr userData);
    public delegate void TALLETRA_ARRIVALCALLBACK(IntPtr video, int videoId, IntPtr userData);
    public delegate void TALLETRA_TOUCHCALLBACK(IntPtr video, IntPtr userData);
    public delegate void TALLETRA_READERCHANGECALLBACK(int type, int idx, int dbt, IntPtr userData);
    public delegate void TALLETRA_READERCALLBACK(int ret, IntPtr userData);
}
