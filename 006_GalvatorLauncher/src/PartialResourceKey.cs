/*
 * Names the localized message entries. MainModule turns these names into strings with ToString and
 * passes them to ResourceString, under the MessageBox category, together with values such as the
 * program name.
 */
namespace Galvator.Launcher
{
    public enum PartialResourceKey
    {
        ProgramIsAlreadyRunning,
        ShutdownOtherProgramFirst,
        CouldNotStartApplication,
        FileCouldNotBeOpened,
        FileCouldNotBeFound,
        ApplicationCouldNotBeContacted,
        ApplicationCouldNotBeLocated,
        ProductUpdatedRunNowQuery,
        LoadingFile,
        InitializingApplication,
        ExcelAppearsUnresponsive,
        CouldNotAttachToExcel,
        CouldNotAttachTOExcel2000,
        Requires32BitExcel,
        RequiredExcelVersion,
        DifferentVersionOfAddinInList,
        DtoolsVersionsMismatch,
        UnableToRunMultipleInstances,
        ApplicationCouldNotBeContactedWithExcelRunningAsAdmin
    }
}
