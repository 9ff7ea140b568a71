// Stand-in for the Xceed component: namespaces placeholder.
namespace Xceed.DockingWindows { internal class NsPlaceholder { } }
