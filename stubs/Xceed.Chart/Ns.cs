// Stand-in for the Xceed component: namespaces placeholder.
namespace Xceed.Chart { internal class NsPlaceholder { } }
namespace Xceed.Chart.Core { internal class NsPlaceholder { } }
namespace Xceed.Chart.Core.Styles { internal class NsPlaceholder { } }
namespace Xceed.Chart.GraphicsCore { internal class NsPlaceholder { } }
namespace Xceed.Chart.Standard { internal class NsPlaceholder { } }
namespace Xceed.Chart.Standard.Charting { internal class NsPlaceholder { } }
namespace Xceed.Chart.Utilities { internal class NsPlaceholder { } }
