// Stand-in for the Xceed component Xceed.Utils: namespaces the project's files import without using a type of them.
namespace Xceed.Utils { internal class NsPlaceholder { } }
namespace Xceed.Utils.Collections { internal class NsPlaceholder { } }
namespace Xceed.Utils.Drawing { internal class NsPlaceholder { } }
