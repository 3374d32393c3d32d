// The SRA files import these namespaces but use no type from them: every type they use is declared in Galvator.Risk.SRA
// or in a referenced part. They are declared here so that the imports resolve.
namespace Galvator.Risk.PNA { }
namespace Galvator.Risk.Common { }
namespace Galvator.Risk.SRA.Engine { }
namespace Galvator.Risk.SRA.Properties { }
namespace Galvator.Risk.Schedule.GanttControl { }
namespace Galvator.Risk.Schedule.Import { }
namespace Galvator.DT.Localization { }
namespace Galvator.DT.Xml { }
namespace Galvator.DT.Utility { }
namespace Galvator.DT.Native8 { }
namespace Galvator.DT.Native.ChartInterface { }
namespace Galvator.DT.XLUtil.Native { }
namespace Galvator.DT.Reporting.Export { }
namespace Galvator.DT.Reporting.DataProcessing { }
namespace Galvator.DT.ParseExcelFormula.ObjectModel { }
namespace Galvator.Dtcoreui.Addin { }
namespace XLU { }
namespace Galvator.DT.Reporting.Export.XML { }
namespace Galvator.Risk.Reporting.Util { }
namespace Galvator.Risk.Reporting.DatasetReportPlugin { }
