// Stands in for DevExpress.XtraBars.ToastNotifications.ToastNotificationsManager: a component the form only declares.
using System.ComponentModel;

namespace DevExpress.XtraBars.ToastNotifications
{
    public class ToastNotificationsManager : Component
    {
        public ToastNotificationsManager() { }
        public ToastNotificationsManager(IContainer container) { container?.Add(this); }
    }
}
