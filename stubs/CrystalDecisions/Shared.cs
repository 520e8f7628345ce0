// Stand-in for CrystalDecisions.Shared (Crystal Reports, commercial): the types TA.exe names.
namespace CrystalDecisions.Shared
{
    public enum ExportFormatType
    {
        Text
    }

    public class ExportOptions
    {
    }

    public class RequestContext
    {
    }
}
