// The schedule files import these namespaces (Schedule.cs, Constants.cs, ColumnAttribute.cs, ColumnAttributeList.cs)
// but call nothing in them: every type the files use is declared in Galvator.Risk.Schedule or comes from Aspose.Tasks.
// They are declared here so that the imports resolve.
namespace Galvator.Risk.Schedule.ASPOSE
{
    public static class ScheduleExtensions { }
}

namespace Galvator.Risk.Schedule.Utilities
{
    public static class Constants { }
}

namespace Galvator.Core.ScheduleRisk
{
    internal static class NamespaceMarker { }
}

namespace Galvator.Core.Common
{
    internal static class NamespaceMarker { }
}
