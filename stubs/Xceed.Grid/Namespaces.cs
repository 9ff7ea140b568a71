// Stand-in for the Xceed component Xceed.Grid: a namespace the project's files import without using a type of it.
namespace Xceed.Grid.Editors { internal static class NamespaceMarker { } }
