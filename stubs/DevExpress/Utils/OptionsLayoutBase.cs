// Stands in for DevExpress.Utils.OptionsLayoutBase: the layout options every control's layout settings share.
namespace DevExpress.Utils
{
    public class OptionsLayoutBase
    {
        /// <summary>The version stored with a saved layout; a saved layout of another version asks the control before it loads.</summary>
        public string LayoutVersion { get; set; } = "";
    }
}
