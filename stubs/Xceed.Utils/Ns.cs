// Stand-in for the Xceed component: namespaces placeholder.
namespace Xceed.Utils { internal class NsPlaceholder { } }
namespace Xceed.Utils.Collections { internal class NsPlaceholder { } }
namespace Xceed.Utils.Drawing { internal class NsPlaceholder { } }
