/*
 * Immutable description of one filter: the simulation and sample (data type and index) it applies
 * to, its filter and value types, and its MinX and MaxX bounds. Filters builds these from native
 * definitions and writes them back.
 */
using Galvator.DT.Native;
using System;

namespace Galvator.DT.Simulation {
    public class Filter {
        public readonly int SimNum;
        public readonly SampleDataType DataType;
        public readonly int DataIndex;
        public readonly FilterType FilterType;
        public readonly FilterValueType ValueType;
        public readonly double MinX;
        public readonly double MaxX;

        public Filter(int simNum, SampleDataType dataType, int dataIndex, FilterType filterType, FilterValueType valueType, double minX, double maxX) {
            this.SimNum      = simNum;
            this.DataType    = dataType;
            this.DataIndex   = dataIndex;
            this.MinX        = minX;
            this.MaxX        = maxX;
            this.FilterType  = filterType;
            this.ValueType   = valueType;
        }

        /// <summary>
        /// Fields appear in a fixed order, and the two doubles are formatted with the current
        /// culture by ToString.
        /// </summary>
        public string Asciify() {
            return "simNum=" + this.SimNum.ToString() +
                   ", dataType=" + this.DataType.ToString() +
                   ",  dataIndex=" + this.DataIndex.ToString() +
                   ", type=" +      this.FilterType.ToString() +
                   ", valueType=" + this.ValueType.ToString() +
                   ", minX=" + this.MinX.ToString() +
                   ", maxX=" + this.MaxX.ToString();
        }
    }
}
