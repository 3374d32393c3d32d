/*
 * Presents one entry of a shared Aspose resource list as an IResource. It holds the list plus a
 * mutable Index, and every property reads or writes the field of the resource at that position
 * when it is called. Nothing is cached, so changing Index retargets the whole object. Enumerators
 * create one instance and move its Index, while Item creates a fresh instance fixed at one
 * position. Library enum values are translated into this namespace's own enums, and a value with
 * no match throws.
 */
using Aspose.Tasks;
using System;
using System.Collections.Generic;

namespace Galvator.Risk.Schedule8
{
    internal class AsposeResource : IResource
    {
        #region Private variables
        private readonly List<Resource> m_ResourceList;

        int IResource.ID
        {
            // Index is -1 after the single-argument constructor, so reading any property before
            // Index is set fails at the list indexer.
            get { return m_ResourceList[Index].Get<int>(Rsc.Id); }
        }

        string IResource.Name
        {
            get { return m_ResourceList[Index].Get<string>(Rsc.Name); }
        }

        public ResourceType Type
        {
            get
            {
                // Only Material, Work and Cost are mapped. Any other library value reaches the
                // default branch and throws.
                switch (m_ResourceList[Index].Get<Aspose.Tasks.ResourceType>(Rsc.Type))
                {
                    case (Aspose.Tasks.ResourceType.Material):
                        return ResourceType.Material;

                    case (Aspose.Tasks.ResourceType.Work):
                        return ResourceType.Work;

                    case (Aspose.Tasks.ResourceType.Cost):
                        return ResourceType.Cost;

                    default:
                        throw new ArgumentOutOfRangeException("DurationType");
                }
            }
        }

        string IResource.MaterialLabel
        {
            get { return m_ResourceList[Index].Get<string>(Rsc.MaterialLabel); }
        }

        string IResource.Initials
        {
            get { return m_ResourceList[Index].Get<string>(Rsc.Initials); }
        }

        string IResource.Group
        {
            get { return m_ResourceList[Index].Get<string>(Rsc.Group); }
        }

        double IResource.MaxUnits
        {
            get { return m_ResourceList[Index].Get<double>(Rsc.MaxUnits); }
            set { m_ResourceList[Index].Set(Rsc.MaxUnits, value); }
        }

        decimal IResource.StandardRate
        {
            get { return m_ResourceList[Index].Get<decimal>(Rsc.StandardRate); }
            set { m_ResourceList[Index].Set(Rsc.StandardRate, value); }
        }

        decimal IResource.OvertimeRate
        {
            get { return m_ResourceList[Index].Get<decimal>(Rsc.OvertimeRate); }
            set { m_ResourceList[Index].Set(Rsc.OvertimeRate, value); }
        }

        decimal IResource.CostPerUse
        {
            get { return m_ResourceList[Index].Get<decimal>(Rsc.CostPerUse); }
            set { m_ResourceList[Index].Set(Rsc.CostPerUse, value); }
        }

        string IResource.Calendar
        {
            // Returns the name of the base calendar of the resource's calendar, not the name of
            // the resource calendar itself.
            get { return m_ResourceList[Index].Get<Calendar>(Rsc.Calendar).BaseCalendar.Name; }
        }

        public ResourceAccrualType AccrueAt
        {
            get
            {
                CostAccrualType l_Type = m_ResourceList[Index].Get<CostAccrualType>(Rsc.AccrueAt);

                // Subtracting -1 shifts the library value up by one so the cases start at zero. An
                // underlying integer of -1 becomes case 0 (Undefined), 0 becomes case 1 (Start),
                // and 3 becomes case 4 (Invalid). The result therefore keeps the same integer as
                // the library value.
                switch ((int)l_Type - -1)
                {
                    case 0:
                        return ResourceAccrualType.Undefined;
                    case 1:
                        return ResourceAccrualType.Start;
                    case 2:
                        return ResourceAccrualType.Prorated;
                    case 3:
                        return ResourceAccrualType.End;
                    case 4:
                        return ResourceAccrualType.Invalid;
                    default:
                        throw new ArgumentOutOfRangeException("DurationType");
                }
            }
        }

        string IResource.Code
        {
            get { return m_ResourceList[Index].Get<string>(Rsc.Code); }
        }

        int IResource.UniqueID
        {
            get { return m_ResourceList[Index].Get<int>(Rsc.Uid); }
        }
        #endregion


        #region Public Implemenation
        /// <summary>
        /// Leaves Index at -1. The caller must set Index before reading any property, as the
        /// resources enumerator does in Current.
        /// </summary>
        public AsposeResource(List<Resource> p_ResourceList)
        {
            m_ResourceList = p_ResourceList;
        }

        public AsposeResource(List<Resource> p_ResourceList, int p_Index)
        {
            m_ResourceList = p_ResourceList;
            Index = p_Index;
        }

        public void Dispose()
        {
        }

        /// <summary>
        /// Position in m_ResourceList that every property reads or writes. Valid values run from 0
        /// to Count - 1.
        /// </summary>
        public int Index { get; set; } = -1;

        #endregion
    }
}
