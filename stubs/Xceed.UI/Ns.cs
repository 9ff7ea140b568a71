// Stand-in for the Xceed component: namespaces placeholder.
namespace Xceed.UI { internal class NsPlaceholder { } }
