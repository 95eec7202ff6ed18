// Stands in for DevExpress.Utils.Localization.XtraLocalizer and DevExpress.XtraEditors.Controls.Localizer: text lookups a subclass can replace.
using System;

namespace DevExpress.Utils.Localization
{
    public abstract class XtraLocalizer<T> where T : struct
    {
        public virtual string Language => "English";
        /// <summary>The text for an id; the base answers the id's name.</summary>
        public virtual string GetLocalizedString(T id) => id.ToString();
    }
}

namespace DevExpress.XtraEditors.Controls
{
    public enum StringId
    {
        XtraMessageBoxOkButtonText, XtraMessageBoxCancelButtonText, XtraMessageBoxYesButtonText, XtraMessageBoxNoButtonText,
        XtraMessageBoxAbortButtonText, XtraMessageBoxRetryButtonText, XtraMessageBoxIgnoreButtonText,
        OK, Cancel, TextEditMenuCopy, TextEditMenuCut, TextEditMenuPaste, TextEditMenuSelectAll, TextEditMenuDelete, TextEditMenuUndo,
        DateEditToday, DateEditClear, LookUpEditValueIsNull, CheckChecked, CheckUnchecked, CheckIndeterminate, InvalidValueText, PictureEditMenuLoad, PictureEditMenuSave
    }

    public class Localizer : Utils.Localization.XtraLocalizer<StringId>
    {
        /// <summary>
        /// The default localizer here answers each id's enum name, for example
        /// "XtraMessageBoxOkButtonText"; DevExpress's default localizer answers English captions
        /// such as "OK".
        /// </summary>
        private static Utils.Localization.XtraLocalizer<StringId> active = new Localizer();
        public static Utils.Localization.XtraLocalizer<StringId> Active { get => active; set => active = value ?? new Localizer(); }
    }
}

namespace DevExpress.Utils
{
    /// <summary>A saved layout being loaded: the version it was saved with.</summary>
    public class LayoutUpgradeEventArgs : EventArgs
    {
        public LayoutUpgradeEventArgs(string previousVersion) { PreviousVersion = previousVersion; }
        public string PreviousVersion { get; }
    }

    public class LayoutAllowEventArgs : LayoutUpgradeEventArgs
    {
        public LayoutAllowEventArgs(string previousVersion) : base(previousVersion) { }
        public bool Allow { get; set; } = true;
    }
    public delegate void LayoutAllowEventHandler(object sender, LayoutAllowEventArgs e);
}
