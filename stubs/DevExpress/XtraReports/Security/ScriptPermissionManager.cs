// Stands in for DevExpress.XtraReports.Security: the script permission setting a host keeps (reports here run no scripts).
namespace DevExpress.XtraReports.Security
{
    public enum ExecutionMode { Deny, Restricted, Unrestricted }

    public class ScriptPermissionManager
    {
        public ScriptPermissionManager(ExecutionMode mode) { ExecutionMode = mode; }
        public ExecutionMode ExecutionMode { get; }
        public static ScriptPermissionManager GlobalInstance { get; set; } = new ScriptPermissionManager(ExecutionMode.Deny);
    }
}
