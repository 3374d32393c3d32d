using System;

namespace Cydavio.Telemetry.DataContracts
{
    /// <summary>
    ///     Determines what information can be sent to the telemetry service.
    /// </summary>
    [Flags]
    public enum Consent
    {
        /// <summary>
        ///     No data can be sent.
        ///     Applications should use this consent level during their first start or after application data is reset.
        /// </summary>
        None = 0,

        /// <summary>
        ///     Only basic data that is sent to telemetry service. This includes :
        ///     OS: <see cref="EnvironmentData.OsName" />, <see cref="EnvironmentData.OsVersion" />
        ///     CPU: <see cref="EnvironmentData.CpuArchitecture" />, <see cref="EnvironmentData.CpuCores" />
        ///     Excel: <see cref="EnvironmentData.ExcelEdition" />, <see cref="EnvironmentData.ExcelVersion" />
        /// </summary>
        Basic = 1 << 0, //1

        /// <summary>
        ///     Only if user is authenticated, user id is sent.
        ///     If also license id and key are provided, telemetry service can determine information about user for the email
        ///     with diagnostic and usage data
        /// </summary>
        Identity = 1 << 1, //2

        /// <summary>
        ///     Not included yet, client IP address will be sent to the telemetry service. This also enables geo ip service.
        /// </summary>
        Location = 1 << 2, //4
    }
}
