// Stand-in for SKGL.SerialKeyConfiguration of the SKGL serial-key library (not served).
// Only constructed by Sec_Ref and handed to Generate and Validate.
namespace SKGL
{
    public class SerialKeyConfiguration : BaseConfiguration
    {
    }
}
