// Stands in for DevExpress.XtraScheduler: the storage keeps appointments, resources, labels and custom-field
// mappings; the control keeps its view settings and selection and draws the appointments of the visible days as
// a plain list of boxes (one row each), which is also what its hit test reports.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraScheduler.Drawing;

namespace DevExpress.XtraScheduler
{
    public enum SchedulerViewType { Day, Week, Month, Timeline, WorkWeek, FullWeek, Gantt, Agenda, Year }
    public enum SchedulerGroupType { None, Date, Resource }
    public enum UsedAppointmentType { None, Recurring, NonRecurring, All, Custom }
    public enum AllowDisplayAppointmentForm { Auto, Always, Never }
    public enum AllowDisplayAppointmentDependencyForm { Auto, Always, Never }
    public enum FirstDayOfWeek { System, Sunday, Monday, Tuesday, Wednesday, Thursday, Friday, Saturday }
    public enum ResourceNavigatorVisibility { Auto, Always, Never }
    public enum AppointmentStatusDisplayType { Never, Time, Bounds }
    public enum NavigationButtonVisibility { Auto, Always, Never }
    public enum AppointmentType { Normal, Pattern, Occurrence, ChangedOccurrence, DeletedOccurrence }
    public enum FieldValueType { Object, String, Integer, Decimal, DateTime, Boolean, Double }

    public class TimeInterval
    {
        public TimeInterval(DateTime start, DateTime end) { Start = start; End = end; }
        public DateTime Start { get; set; }
        public DateTime End { get; set; }
    }

    public class TimeOfDayInterval
    {
        public TimeOfDayInterval() { }
        public TimeOfDayInterval(TimeSpan start, TimeSpan end) { Start = start; End = end; }
        public TimeSpan Start { get; set; }
        public TimeSpan End { get; set; } = TimeSpan.FromDays(1);
    }

    public class TimeRuler { }

    public interface IPersistentObject
    {
        CustomFieldCollection CustomFields { get; }
    }

    /// <summary>An appointment's extra fields; a name the owning storage has no mapping for is not kept.</summary>
    public class CustomFieldCollection
    {
        private readonly Appointment owner;
        private readonly Dictionary<string, object> values = new Dictionary<string, object>(StringComparer.Ordinal);
        internal CustomFieldCollection(Appointment owner) { this.owner = owner; }
        public object this[string name]
        {
            get => values.TryGetValue(name, out var v) ? v : null;
            set
            {
                var storage = owner.Storage;
                if (storage != null && !storage.Appointments.CustomFieldMappings.Any(m => m.Name == name)) return;
                values[name] = value;
            }
        }
    }

    public class Appointment : IPersistentObject
    {
        internal SchedulerDataStorage Storage;
        internal Appointment(SchedulerDataStorage storage, AppointmentType type) { Storage = storage; Type = type; CustomFields = new CustomFieldCollection(this); }
        public AppointmentType Type { get; }
        public string Subject { get; set; } = "";
        public string Location { get; set; } = "";
        public string Description { get; set; } = "";
        public object LabelKey { get; set; }
        public object ResourceId { get; set; }
        public DateTime Start { get; set; }
        public DateTime End { get; set; }
        public CustomFieldCollection CustomFields { get; }
    }

    public class Resource
    {
        public Resource(object id, string caption) { Id = id; Caption = caption; }
        public object Id { get; set; }
        public string Caption { get; set; }
        public Color Color { get; set; }
    }

    public class AppointmentLabel
    {
        /// <summary>
        /// menuCaption is dropped here, while the DevExpress label keeps it for the label menu.
        /// </summary>
        public AppointmentLabel(object id, string displayName, string menuCaption, Color color) { Id = id; DisplayName = displayName; Color = color; }
        public object Id { get; }
        public string DisplayName { get; set; }
        public Color Color { get; set; }
    }

    public class AppointmentLabelCollection : Collection<AppointmentLabel>
    {
        public AppointmentLabel CreateNewLabel(object id, string displayName, string menuCaption, Color color) => new AppointmentLabel(id, displayName, menuCaption, color);
        public AppointmentLabel GetById(object id) => this.FirstOrDefault(l => Equals(l.Id, id) || Convert.ToString(l.Id) == Convert.ToString(id));
    }

    public class AppointmentCustomFieldMapping
    {
        public AppointmentCustomFieldMapping(string name, string member) : this(name, member, FieldValueType.Object) { }
        public AppointmentCustomFieldMapping(string name, string member, FieldValueType valueType) { Name = name; Member = member; ValueType = valueType; }
        public string Name { get; set; }
        public string Member { get; set; }
        public FieldValueType ValueType { get; set; }
    }

    public class AppointmentCollection : Collection<Appointment>
    {
        public void AddRange(Appointment[] items) { foreach (var a in items) Add(a); }
    }

    public class AppointmentStorage
    {
        /// <summary>
        /// Raised only when an appointment is added, removed or cleared, not when a stored
        /// appointment's properties change, whereas the DevExpress storage also reports edits to
        /// the appointments it holds.
        /// </summary>
        internal event EventHandler Changed;
        internal AppointmentStorage() { Items = new NotifyingAppointments(this); }
        public AppointmentLabelCollection Labels { get; } = new AppointmentLabelCollection();
        public Collection<AppointmentCustomFieldMapping> CustomFieldMappings { get; } = new Collection<AppointmentCustomFieldMapping>();
        public AppointmentCollection Items { get; }
        public int Count => Items.Count;
        public Appointment this[int index] => Items[index];
        public void Add(Appointment appointment) => Items.Add(appointment);
        public void Remove(Appointment appointment) => Items.Remove(appointment);
        public void Clear() => Items.Clear();
        internal void OnChanged() => Changed?.Invoke(this, EventArgs.Empty);

        private class NotifyingAppointments : AppointmentCollection
        {
            private readonly AppointmentStorage owner;
            public NotifyingAppointments(AppointmentStorage owner) { this.owner = owner; }
            protected override void InsertItem(int index, Appointment item) { base.InsertItem(index, item); owner.OnChanged(); }
            protected override void RemoveItem(int index) { base.RemoveItem(index); owner.OnChanged(); }
            protected override void ClearItems() { base.ClearItems(); owner.OnChanged(); }
        }
    }

    public class ResourceStorage
    {
        public Collection<Resource> Items { get; } = new Collection<Resource>();
        public int Count => Items.Count;
        public Resource CreateResource(object id) => new Resource(id, Convert.ToString(id));
        public Resource CreateResource(object id, string caption) => new Resource(id, caption);
        public Resource CreateResource(object id, string caption, Color color) => new Resource(id, caption) { Color = color };
        public void Add(Resource resource) => Items.Add(resource);
        public void Clear() => Items.Clear();
    }

    public class AppointmentDependencyStorage
    {
        public bool AutoReload { get; set; } = true;
    }

    public class SchedulerDataStorage : Component, ISupportInitialize
    {
        public SchedulerDataStorage() { }
        public SchedulerDataStorage(IContainer container) { container?.Add(this); }
        public AppointmentStorage Appointments { get; } = new AppointmentStorage();
        public ResourceStorage Resources { get; } = new ResourceStorage();
        public AppointmentDependencyStorage AppointmentDependencies { get; } = new AppointmentDependencyStorage();
        public Appointment CreateAppointment(AppointmentType type) => new Appointment(this, type);
        public Appointment CreateAppointment(AppointmentType type, DateTime start, DateTime end) => new Appointment(this, type) { Start = start, End = end };
        public void BeginInit() { }
        public void EndInit() { }
    }

    public class SchedulerStorage : SchedulerDataStorage
    {
        public SchedulerStorage() { }
        public SchedulerStorage(IContainer container) : base(container) { }
    }

    public class SchedulerOptionsBehavior
    {
        public bool SelectOnRightClick { get; set; }
        public bool ShowRemindersForm { get; set; } = true;
    }

    public class SchedulerOptionsCustomization
    {
        /// <summary>
        /// None of these flags but AllowDisplayAppointmentForm is read by this stub, which offers
        /// no drag, resize, copy, delete or in-place editing, while DevExpress applies each flag to
        /// those actions.
        /// </summary>
        public UsedAppointmentType AllowAppointmentCopy { get; set; } = UsedAppointmentType.All;
        public UsedAppointmentType AllowAppointmentCreate { get; set; } = UsedAppointmentType.All;
        public UsedAppointmentType AllowAppointmentDelete { get; set; } = UsedAppointmentType.All;
        public UsedAppointmentType AllowAppointmentDrag { get; set; } = UsedAppointmentType.All;
        public UsedAppointmentType AllowAppointmentDragBetweenResources { get; set; } = UsedAppointmentType.All;
        public UsedAppointmentType AllowAppointmentEdit { get; set; } = UsedAppointmentType.All;
        public UsedAppointmentType AllowAppointmentResize { get; set; } = UsedAppointmentType.All;
        public UsedAppointmentType AllowInplaceEditor { get; set; } = UsedAppointmentType.All;
        public bool AllowAppointmentMultiSelect { get; set; } = true;
        public bool AllowDisplayAppointmentFlyout { get; set; } = true;
        public AllowDisplayAppointmentForm AllowDisplayAppointmentForm { get; set; }
        public AllowDisplayAppointmentDependencyForm AllowDisplayAppointmentDependencyForm { get; set; }
    }

    public class ResourceHeadersOptions
    {
        public int Height { get; set; }
    }

    public class SchedulerOptionsView
    {
        public bool EnableAnimation { get; set; } = true;
        public FirstDayOfWeek FirstDayOfWeek { get; set; }
        public ResourceHeadersOptions ResourceHeaders { get; } = new ResourceHeadersOptions();
    }

    public class DateNavigationBar
    {
        public bool Visible { get; set; } = true;
    }

    public class ResourceNavigator
    {
        public ResourceNavigatorVisibility Visibility { get; set; }
    }

    public class AppointmentDisplayOptions
    {
        public AppointmentStatusDisplayType StatusDisplayType { get; set; }
    }

    public class SchedulerViewBase
    {
        internal SchedulerViewBase(SchedulerControl control) { Control = control; ViewInfo = new SchedulerViewInfoBase(control); }
        internal SchedulerControl Control { get; }
        public bool Enabled { get; set; } = true;
        public bool UseOptimizedScrolling { get; set; } = true;
        public SchedulerViewInfoBase ViewInfo { get; }
        public NavigationButtonVisibility NavigationButtonVisibility { get; set; }
        public AppointmentDisplayOptions AppointmentDisplayOptions { get; } = new AppointmentDisplayOptions();
    }

    public class DayView : SchedulerViewBase
    {
        internal DayView(SchedulerControl control) : base(control) { }
        /// <summary>
        /// The day-view settings below are only stored, and painting ignores time scale, work time
        /// and visible time and draws no day headers or all-day area, unlike the DevExpress time
        /// grid.
        /// </summary>
        public bool ShowAllDayArea { get; set; } = true;
        public bool ShowDayHeaders { get; set; } = true;
        public bool ShowMoreButtons { get; set; } = true;
        public Collection<TimeRuler> TimeRulers { get; } = new Collection<TimeRuler>();
        public TimeSpan TimeScale { get; set; } = TimeSpan.FromMinutes(30);
        public TimeSpan TopRowTime { get; set; }
        public TimeOfDayInterval WorkTime { get; set; } = new TimeOfDayInterval(TimeSpan.FromHours(8), TimeSpan.FromHours(17));
        public TimeOfDayInterval VisibleTime { get; set; } = new TimeOfDayInterval(TimeSpan.Zero, TimeSpan.FromDays(1));
    }

    public class WorkWeekView : DayView { internal WorkWeekView(SchedulerControl c) : base(c) { } }
    public class FullWeekView : WorkWeekView { internal FullWeekView(SchedulerControl c) : base(c) { } }

    public class SchedulerViewRepository
    {
        internal SchedulerViewRepository(SchedulerControl c)
        {
            DayView = new DayView(c); WorkWeekView = new WorkWeekView(c); FullWeekView = new FullWeekView(c);
            // Week, Month, Timeline, Gantt, Agenda and Year views are plain SchedulerViewBase
            // objects here with no settings of their own, while DevExpress gives each its own view
            // class.
            WeekView = new SchedulerViewBase(c); MonthView = new SchedulerViewBase(c); TimelineView = new SchedulerViewBase(c);
            GanttView = new SchedulerViewBase(c); AgendaView = new SchedulerViewBase(c); YearView = new SchedulerViewBase(c);
        }
        public DayView DayView { get; }
        public WorkWeekView WorkWeekView { get; }
        public FullWeekView FullWeekView { get; }
        public SchedulerViewBase WeekView { get; }
        public SchedulerViewBase MonthView { get; }
        public SchedulerViewBase TimelineView { get; }
        public SchedulerViewBase GanttView { get; }
        public SchedulerViewBase AgendaView { get; }
        public SchedulerViewBase YearView { get; }
    }

    public delegate void AppointmentFormEventHandler(object sender, AppointmentFormEventArgs e);
    public class AppointmentFormEventArgs : EventArgs
    {
        public AppointmentFormEventArgs(Appointment appointment) { Appointment = appointment; }
        public Appointment Appointment { get; }
        public bool Handled { get; set; }
    }

    public delegate void AppointmentViewInfoCustomizingEventHandler(object sender, AppointmentViewInfoCustomizingEventArgs e);
    public class AppointmentViewInfoCustomizingEventArgs : EventArgs
    {
        public AppointmentViewInfoCustomizingEventArgs(AppointmentViewInfo viewInfo) { ViewInfo = viewInfo; }
        public AppointmentViewInfo ViewInfo { get; }
    }

    public class SchedulerPopupMenu
    {
        public bool Visible { get; set; } = true;
    }

    public delegate void PopupMenuShowingEventHandler(object sender, PopupMenuShowingEventArgs e);
    public class PopupMenuShowingEventArgs : EventArgs
    {
        public PopupMenuShowingEventArgs(SchedulerPopupMenu menu) { Menu = menu; }
        public SchedulerPopupMenu Menu { get; }
    }

    public class SchedulerControl : Control, ISupportInitialize
    {
        private SchedulerDataStorage storage;
        private DateTime start = DateTime.Today;
        private int updateLevel;

        public SchedulerControl()
        {
            Views = new SchedulerViewRepository(this);
            SetStyle(ControlStyles.ResizeRedraw | ControlStyles.OptimizedDoubleBuffer, true);
        }

        public SchedulerDataStorage DataStorage
        {
            get => storage;
            set
            {
                if (storage != null) storage.Appointments.Changed -= StorageChanged;
                storage = value;
                if (storage != null) storage.Appointments.Changed += StorageChanged;
                Invalidate();
            }
        }
        public SchedulerDataStorage Storage { get => DataStorage; set => DataStorage = value; }
        public SchedulerViewType ActiveViewType { get; set; } = SchedulerViewType.Day;
        public SchedulerGroupType GroupType { get; set; }
        public SchedulerViewRepository Views { get; }
        public SchedulerOptionsBehavior OptionsBehavior { get; } = new SchedulerOptionsBehavior();
        public SchedulerOptionsCustomization OptionsCustomization { get; } = new SchedulerOptionsCustomization();
        public SchedulerOptionsView OptionsView { get; } = new SchedulerOptionsView();
        public DateNavigationBar DateNavigationBar { get; } = new DateNavigationBar();
        public ResourceNavigator ResourceNavigator { get; } = new ResourceNavigator();
        public AppointmentCollection SelectedAppointments { get; } = new AppointmentCollection();
        public TimeInterval SelectedInterval { get; set; }
        public Resource SelectedResource { get; set; }

        public SchedulerViewBase ActiveView
        {
            get
            {
                switch (ActiveViewType)
                {
                    case SchedulerViewType.Day: return Views.DayView;
                    case SchedulerViewType.WorkWeek: return Views.WorkWeekView;
                    case SchedulerViewType.FullWeek: return Views.FullWeekView;
                    case SchedulerViewType.Week: return Views.WeekView;
                    case SchedulerViewType.Month: return Views.MonthView;
                    case SchedulerViewType.Timeline: return Views.TimelineView;
                    case SchedulerViewType.Gantt: return Views.GanttView;
                    case SchedulerViewType.Agenda: return Views.AgendaView;
                    default: return Views.YearView;
                }
            }
        }

        /// <summary>The first visible day; changing it raises VisibleIntervalChanged.</summary>
        public DateTime Start
        {
            get => start;
            set
            {
                if (start == value) return;
                start = value;
                VisibleIntervalChanged?.Invoke(this, EventArgs.Empty);
                Invalidate();
            }
        }

        internal int VisibleDays
        {
            get
            {
                // Timeline, Gantt, Agenda, Year, Week and FullWeek all count as seven days from
                // Start, with no alignment to the first day of the week, whereas DevExpress sizes
                // each view by its own rules, such as a whole year for the year view.
                switch (ActiveViewType)
                {
                    case SchedulerViewType.Day: return 1;
                    case SchedulerViewType.WorkWeek: return 5;
                    case SchedulerViewType.Month: return 42;
                    default: return 7;
                }
            }
        }

        public event EventHandler VisibleIntervalChanged;
        public event AppointmentFormEventHandler EditAppointmentFormShowing;
        public event PopupMenuShowingEventHandler PopupMenuShowing;
        public event AppointmentViewInfoCustomizingEventHandler AppointmentViewInfoCustomizing;

        public void BeginUpdate() { updateLevel++; }
        public void EndUpdate() { if (updateLevel > 0) updateLevel--; if (updateLevel == 0) Invalidate(); }
        public void BeginInit() { }
        public void EndInit() { }

        private void StorageChanged(object sender, EventArgs e) { if (updateLevel == 0) Invalidate(); }

        internal IEnumerable<Appointment> VisibleAppointments()
        {
            if (storage == null) return Enumerable.Empty<Appointment>();
            var from = start.Date;
            var to = from.AddDays(VisibleDays);
            // Recurring patterns are not expanded into occurrences: each stored appointment is
            // listed once by its own Start and End, whereas DevExpress draws every occurrence in
            // range.
            return storage.Appointments.Items.Where(a => a.End >= from && a.Start < to).OrderBy(a => a.Start);
        }

        internal const int RowHeight = 24;

        /// <summary>
        /// Hit testing follows the stub's one-row list: the point is matched against rows in paint
        /// order, and any other point reports the whole first visible day as the cell, with the
        /// selected or first resource, whereas DevExpress returns the time cell, header or area
        /// under the point.
        /// </summary>
        internal SchedulerHitInfo CalcHitInfo(Point pt)
        {
            int row = 0;
            foreach (var a in VisibleAppointments())
            {
                if (new Rectangle(0, row * RowHeight, ClientSize.Width, RowHeight).Contains(pt))
                    return new SchedulerHitInfo(SchedulerHitTest.AppointmentContent, new AppointmentViewInfo(a));
                row++;
            }
            var day = start.Date;
            var cell = new SelectableIntervalViewInfo(new TimeInterval(day, day.AddDays(1)), SelectedResource ?? storage?.Resources.Items.FirstOrDefault());
            return new SchedulerHitInfo(SchedulerHitTest.Cell, cell);
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            var hit = CalcHitInfo(e.Location);
            if (hit.ViewInfo is AppointmentViewInfo av)
            {
                // Clicking an appointment with either button replaces the selection with it alone,
                // ignoring Ctrl and AllowAppointmentMultiSelect, unlike DevExpress, which can add
                // to the selection.
                SelectedAppointments.Clear();
                SelectedAppointments.Add(av.Appointment);
            }
            else if (e.Button == MouseButtons.Left || OptionsBehavior.SelectOnRightClick)
            {
                SelectedInterval = hit.ViewInfo.Interval;
                SelectedResource = hit.ViewInfo.Resource;
            }
            Invalidate();
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            // Only the event is raised: no menu appears afterwards and the menu's Visible flag is
            // never read, whereas DevExpress shows its context menu unless the handler hides it.
            if (e.Button == MouseButtons.Right) PopupMenuShowing?.Invoke(this, new PopupMenuShowingEventArgs(new SchedulerPopupMenu()));
            base.OnMouseUp(e);
        }

        protected override void OnMouseDoubleClick(MouseEventArgs e)
        {
            // Handled is never checked and no form is shown after the event, while DevExpress
            // opens its own appointment form unless a handler sets Handled.
            if (CalcHitInfo(e.Location).ViewInfo is AppointmentViewInfo av && OptionsCustomization.AllowDisplayAppointmentForm != AllowDisplayAppointmentForm.Never)
                EditAppointmentFormShowing?.Invoke(this, new AppointmentFormEventArgs(av.Appointment));
            base.OnMouseDoubleClick(e);
        }

        /// <summary>
        /// Draws one box per visible appointment in start order, colored by its label, with no time
        /// grid or resource grouping, unlike the DevExpress views, and GroupType is not consulted.
        /// </summary>
        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            int row = 0;
            foreach (var a in VisibleAppointments())
            {
                var vi = new AppointmentViewInfo(a);
                var label = storage?.Appointments.Labels.GetById(a.LabelKey);
                if (label != null) vi.Appearance.BackColor = label.Color;
                AppointmentViewInfoCustomizing?.Invoke(this, new AppointmentViewInfoCustomizingEventArgs(vi));
                var r = new Rectangle(0, row * RowHeight, ClientSize.Width - 1, RowHeight - 2);
                var back = vi.Appearance.BackColor.IsEmpty ? SystemColors.Info : vi.Appearance.BackColor;
                var fore = vi.Appearance.ForeColor.IsEmpty ? SystemColors.InfoText : vi.Appearance.ForeColor;
                using (var b = new SolidBrush(back)) e.Graphics.FillRectangle(b, r);
                if (SelectedAppointments.Contains(a)) e.Graphics.DrawRectangle(SystemPens.Highlight, r);
                var text = a.Start.ToString("g") + "  " + a.Subject + (string.IsNullOrEmpty(a.Location) ? "" : "  (" + a.Location + ")");
                TextRenderer.DrawText(e.Graphics, text, Font, r, fore, TextFormatFlags.VerticalCenter | (RightToLeft == RightToLeft.Yes ? TextFormatFlags.RightToLeft | TextFormatFlags.Right : TextFormatFlags.Left));
                row++;
            }
        }
    }
}

namespace DevExpress.XtraScheduler.Drawing
{
    public enum SchedulerHitTest { None = 0, Cell = 1, ResourceHeader = 2, DayHeader = 4, AllDayArea = 8, AppointmentContent = 1024 }

    public class SelectableIntervalViewInfo
    {
        public SelectableIntervalViewInfo(TimeInterval interval, Resource resource) { Interval = interval; Resource = resource; }
        public TimeInterval Interval { get; }
        public Resource Resource { get; }
    }

    public class AppointmentViewInfo : SelectableIntervalViewInfo
    {
        public AppointmentViewInfo(Appointment appointment) : base(new TimeInterval(appointment.Start, appointment.End), null) { Appointment = appointment; }
        public Appointment Appointment { get; }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
    }

    public class SchedulerHitInfo
    {
        public SchedulerHitInfo(SchedulerHitTest hitTest, SelectableIntervalViewInfo viewInfo) { HitTest = hitTest; ViewInfo = viewInfo; }
        public SchedulerHitTest HitTest { get; }
        public SelectableIntervalViewInfo ViewInfo { get; }
    }

    public class SchedulerViewInfoBase
    {
        private readonly SchedulerControl control;
        internal SchedulerViewInfoBase(SchedulerControl control) { this.control = control; }
        public SchedulerHitInfo CalcHitInfo(Point pt, bool layoutOnly) => control.CalcHitInfo(pt);
    }
}
