// Stands in for DevExpress DevExpress.Data.Mask: the mask manager kinds an editor's MaskSettings names by type.
namespace DevExpress.Data.Mask
{
    public abstract class MaskManager { }
    public class NumericMaskManager : MaskManager { }
    public class DateTimeMaskManager : MaskManager { }
    public class SimpleMaskManager : MaskManager { }
}
