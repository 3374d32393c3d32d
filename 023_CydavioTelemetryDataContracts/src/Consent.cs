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

        /// <summary>
        ///     The user has not answered yet (the sign bit, so stored values below zero read as this);
        ///     nothing can be sent until they do.
        /// </summary>
        NotYetAsked = int.MinValue,

        /// <summary>
        ///     Product data (<see cref="ProductData" />); any other consent includes it.
        /// </summary>
        Product = 1 << 3, //8

        /// <summary>
        ///     Environment data beyond the basic values.
        /// </summary>
        OptionalEnvironment = 1 << 4, //16

        /// <summary>
        ///     Error reports (exceptions and crashes).
        /// </summary>
        OptionalExceptions = 1 << 5, //32

        /// <summary>
        ///     Feature usage events.
        /// </summary>
        Usage = 1 << 6, //64
    }
}
