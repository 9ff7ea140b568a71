// Stand-in for the Xceed component: namespaces placeholder.
namespace Xceed.Grid { internal class NsPlaceholder { } }
namespace Xceed.Grid.Collections { internal class NsPlaceholder { } }
namespace Xceed.Grid.Editors { internal class NsPlaceholder { } }
