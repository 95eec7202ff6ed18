// Stands in for DevExpress.XtraEditors.Controls: enumerations the project's editors set.
namespace DevExpress.XtraEditors
{
    public enum PopupCloseMode { Normal, Immediate, Cancel, ButtonClick, CloseUpKey }
    public enum TileItemBorderVisibility { Auto, Always, Never }
    public enum TileControlScrollMode { Default, ScrollBar, TouchScrollBar, ScrollButtons, None }
}

namespace DevExpress.XtraEditors.Controls
{
    public enum ButtonPredefines { Glyph = 0, Close, Right, Left, Up, Down, Ellipsis, Combo, Undo, Redo, OK, Delete, Plus, Minus, SpinUp, SpinDown, SpinRight, SpinLeft, DropDown, Search, Clear, Separator, Default = 99 }
    public enum BorderStyles { Default, NoBorder, Simple, Flat, HotFlat, UltraFlat, Style3D, Office2003 }
    public enum TextEditStyles { Standard, DisableTextEditor, HideTextEditor }
    public enum PaintStyles { Default, Light }
    public enum SearchMode { OnlyInPopup, AutoComplete, AutoFilter, AutoSearch, AutoSuggest }
    public enum EditValueChangedFiringMode { Default, Buffered }
    public enum ExceptionMode { Default, DisplayError, ThrowException, NoAction, Ignore }
    public enum PictureSizeMode { Clip, Stretch, Zoom, StretchHorizontal, StretchVertical, Squeeze }
    public enum PictureStoreMode { Default, Image, ByteArray }
    public enum StyleIndeterminate { Unchecked, Grayed, Inactive }
    public enum CheckStyles { Standard, Radio, Style1, Style2, UserDefined }
    public enum CameraMenuItemVisibility { Auto, Always, Never }
}
