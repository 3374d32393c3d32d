// Stands in for Aspose.Tasks.Saving: the output formats a schedule may be written in (the stand-in reads only).
namespace Aspose.Tasks.Saving
{
    public enum SaveFileFormat { Xml = 0, Mpp = 1, Xer = 2 }
}
