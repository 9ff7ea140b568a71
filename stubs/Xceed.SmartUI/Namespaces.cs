// Stand-in for the Xceed component Xceed.SmartUI: namespaces the project's files import without using a type of them.
namespace Xceed.SmartUI.Controls { internal static class NamespaceMarker { } }
namespace Xceed.SmartUI.Controls.ButtonItem { internal static class NamespaceMarker { } }
namespace Xceed.SmartUI.Controls.ButtonList { internal static class NamespaceMarker { } }
namespace Xceed.SmartUI.Controls.Expando { internal static class NamespaceMarker { } }
namespace Xceed.SmartUI.Controls.ExplorerBar { internal static class NamespaceMarker { } }
namespace Xceed.SmartUI.Controls.GridView { internal static class NamespaceMarker { } }
namespace Xceed.SmartUI.Controls.Navigation { internal static class NamespaceMarker { } }
namespace Xceed.SmartUI.Controls.OutlookBar { internal static class NamespaceMarker { } }
namespace Xceed.SmartUI.Controls.SpinEdit { internal static class NamespaceMarker { } }
namespace Xceed.SmartUI.Controls.Tab { internal static class NamespaceMarker { } }
namespace Xceed.SmartUI.Controls.TaskList { internal static class NamespaceMarker { } }
namespace Xceed.SmartUI.Graphics { internal static class NamespaceMarker { } }
