// Stand-in for SKGL.BaseConfiguration of the SKGL serial-key library (not served).
// Only the type is used: Sec_Ref keeps two configurations typed as it.
namespace SKGL
{
    public class BaseConfiguration
    {
    }
}
