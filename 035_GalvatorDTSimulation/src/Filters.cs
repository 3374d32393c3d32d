/*
 * Wraps the filter list that the native library holds for one model's context. Every member goes
 * straight to native calls through the context handle, so nothing is cached here and each read
 * reflects the current native state. Filters are read one at a time through the indexer or ToList,
 * replaced as a whole with Store, switched on and off through Enabled, and summarised by Digest.
 */
using Galvator.DT.Native;
using System;
using System.Collections.Generic;

namespace Galvator.DT.Simulation {
    public class Filters {
        protected readonly ModelData ModelData;

        internal Filters(ModelData modelData) {
            this.ModelData = modelData;
        }

        /// <summary>
        /// Each read of Length makes a new native call. The context is cast through LibContext to
        /// get the handle that the native functions take.
        /// </summary>
        public int Length => RSKLIB_Funcs.RSK8_GetNumFiltersNetH((Galvator.DT.Native.SafeMemoryHandle) ((LibContext)this.ModelData.SimLibContext));

        public Filter this[int index] {
            get {
                int simNum;
                short dataType;
                int dataIndex;
                short filterType;
                short valueType;
                double minX, maxX;

                // The native call fills every out parameter. The three shorts are then cast to
                // enum types, so the enum values must match the native codes.
                RSKLIB_Funcs.RSK8_GetIndexedFilterDefNetH((Galvator.DT.Native.SafeMemoryHandle) (LibContext)this.ModelData.SimLibContext,
                                                          index,
                                                          out simNum,
                                                          out dataType,
                                                          out dataIndex,
                                                          out filterType,
                                                          out valueType,
                                                          out minX,
                                                          out maxX);

                return new Filter(simNum, (SampleDataType)dataType, dataIndex, (FilterType)filterType, (FilterValueType) valueType, minX, maxX);
            }
        }

        public List<Filter> ToList() {
            List<Filter> filters = new List<Filter>();
            // Length is read again at every loop test, so each pass makes a native count call as
            // well as a native definition read.
            for (int n=0; n<this.Length; n++) {
                filters.Add(this[n]);
            }

            return filters;
        }

        /// <summary>
        /// Replaces the list rather than appending to it. Existing native filters are cleared
        /// first, then each entry is set in list order. An empty list leaves no filters defined.
        /// </summary>
        public void Store(List<Filter> filters) {
            RSKLIB_Funcs.RSK8_ClearFiltersNetH((Galvator.DT.Native.SafeMemoryHandle) ((LibContext)this.ModelData.SimLibContext), false);

            for (int n=0; n<filters.Count; n++) {
                RSKLIB_Funcs.RSK8_SetFilterDefNetH((Galvator.DT.Native.SafeMemoryHandle) ((LibContext)this.ModelData.SimLibContext),
                                                   filters[n].SimNum,
                                                   (short)filters[n].DataType,
                                                   filters[n].DataIndex,
                                                   (short)filters[n].FilterType,
                                                   (short)filters[n].ValueType,
                                                   filters[n].MinX,
                                                   filters[n].MaxX);
            }
        }

        public bool Enabled {
            get {
                // Passing -1 queries the flag without changing it, and any nonzero return counts
                // as enabled.
                return RSKLIB_Funcs.RSK8_EnableFiltersNetH((Galvator.DT.Native.SafeMemoryHandle) ((LibContext)this.ModelData.SimLibContext),
                                                           (short)-1) != 0; // returns existing filter enabled setting
            }

            set {
                // The setter sends 1 for true and 0 for false.
                RSKLIB_Funcs.RSK8_EnableFiltersNetH((Galvator.DT.Native.SafeMemoryHandle) ((LibContext)this.ModelData.SimLibContext),
                                                    (short)(value ? 1 : 0));
            }
        }

        public string Digest => RSKLIB_Funcs.RSK8_GetFiltersDigestNetH((Galvator.DT.Native.SafeMemoryHandle) ((LibContext)this.ModelData.SimLibContext));
    }
}
