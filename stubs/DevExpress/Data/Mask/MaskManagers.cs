// Stands in for DevExpress DevExpress.Data.Mask: the mask manager kinds an editor's MaskSettings names by type.
namespace DevExpress.Data.Mask
{
    public class NumericMaskManager { }
    public class DateTimeMaskManager { }
    public class SimpleMaskManager { }
}
