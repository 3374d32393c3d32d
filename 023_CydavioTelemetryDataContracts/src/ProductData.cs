/*
 * Identity and build details of the reporting product. Dates and Architecture are nullable, so an
 * unset Architecture stays null rather than reading as x86.
 */
using System;
using Cydavio.Telemetry.DataContracts.KnownValues;

namespace Cydavio.Telemetry.DataContracts
{
    public class ProductData
    {
        public string Id { get; set; }
        public string Version { get; set; }
        public string Edition { get; set; }
        public string Build { get; set; }
        public DateTimeOffset? BuildDate { get; set; }
        public DateTimeOffset? ReleaseDate { get; set; }
        public Architecture? Architecture { get; set; }
    }
}
