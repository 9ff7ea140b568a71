// Stand-in for the Xceed component Xceed.Chart: namespaces the project's files import without using a type of them.
namespace Xceed.Chart.Core.Styles { internal static class NamespaceMarker { } }
namespace Xceed.Chart.GraphicsCore { internal static class NamespaceMarker { } }
namespace Xceed.Chart.Standard { internal static class NamespaceMarker { } }
namespace Xceed.Chart.Standard.Charting { internal static class NamespaceMarker { } }
namespace Xceed.Chart.Utilities { internal static class NamespaceMarker { } }
