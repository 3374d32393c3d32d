/*
 * Defines the view of one resource: identifiers, descriptive text, cost rates and limits. Only the
 * rates, cost per use and maximum units are writable.
 */
using System;

namespace Galvator.Risk.Schedule8
{
    public interface IResource : IDisposable
    {
        int ID{ get; }

        string Name { get; }

        ResourceType Type { get; }

        string MaterialLabel { get; }

        string Initials { get; }

        string Group { get; }

        double MaxUnits { get; set; }

        decimal StandardRate { get; set; }

        decimal OvertimeRate { get; set; }

        decimal CostPerUse { get; set; }

        ResourceAccrualType AccrueAt { get; }

        string Calendar { get; }

        string Code { get; }

        int UniqueID { get; }
    }
}
