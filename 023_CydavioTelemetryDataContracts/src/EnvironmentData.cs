/*
 * Describes the machine a session runs on: operating system, host application, CPU, memory and
 * device. Value-type fields are nullable, so an unreported value stays null rather than reading as
 * zero or as the first enum member.
 */
using System.ComponentModel.DataAnnotations;
using Cydavio.Telemetry.DataContracts.KnownValues;

namespace Cydavio.Telemetry.DataContracts
{
    public class EnvironmentData
    {
        public OsName? OsName { get; set; }
        public string OsVersion { get; set; }
        public string OsLanguageCode { get; set; }
        public string ExcelEdition { get; set; }
        public string ExcelVersion { get; set; }
        public string CpuVendor { get; set; }
        public string CpuModel { get; set; }
        public Architecture? CpuArchitecture { get; set; }
        public int? CpuCores { get; set; }
        public double? DeviceMemory { get; set; }
        public string DeviceVendor { get; set; }
        public string DeviceModel { get; set; }
        public string DeviceId { get; set; }
    }
}
