// Stand-in for SKGL.Generate of the SKGL serial-key library (not served).
// Sec_Ref only constructs it; it makes no keys.
namespace SKGL
{
    public class Generate
    {
        public Generate(SerialKeyConfiguration configuration)
        {
        }
    }
}
