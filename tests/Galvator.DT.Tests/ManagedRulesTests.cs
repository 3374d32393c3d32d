using System.Collections.Generic;
using System.Linq;
using Galvator.DT.Native;
using Galvator.DT.Simulation;
using Xunit;

namespace Galvator.DT.Tests
{
    public class ManagedRulesTests
    {
        [Fact]
        public void Serializer_ReadsUtf16AndOneBytePerCharStrings()
        {
            var bytes = Serializer.serialize("Zürich €").ToList();
            // high bit of the length prefix: one byte per char, then the next field follows
            bytes.AddRange(new byte[] { 3, 0, 0, 0x80, (byte)'a', (byte)'b', 0xE9 });
            bytes.AddRange(Serializer.serialize(42));
            byte[] data = bytes.ToArray();
            int offset = 0;
            Assert.Equal("Zürich €", Serializer.deserialize_string(data, ref offset));
            Assert.Equal("ab\u00e9", Serializer.deserialize_string(data, ref offset));
            Assert.Equal(42, Serializer.deserialize_int(data, ref offset));
            Assert.Equal(data.Length, offset);
        }

        [Fact]
        public void LookupTable_IsBuiltOnFirstUse_LowestIndexWinsAndUnknownNameThrows()
        {
            int calls = 0;
            string[] names = { "Profit", "Cost", "PROFIT" };
            var table = new LazyStringToIndexLookupTable(names.Length, i => { calls++; return names[i]; });
            Assert.Equal(0, calls);
            Assert.Equal(0, table["profit"]);
            Assert.Equal(1, table["cost"]);
            Assert.Equal(3, calls);
            Assert.Throws<KeyNotFoundException>(() => table["Cost"]);
        }

        [Fact]
        public void StepwiseRegressionResults_DecodesHeaderThenCoefficientRecords()
        {
            var b = new List<byte>();
            b.AddRange(Serializer.serialize(4));          // status: manyIterationsRemoved
            b.AddRange(Serializer.serialize(0.81));       // R squared
            b.AddRange(Serializer.serialize(2.5));        // equation constant
            b.AddRange(Serializer.serialize(2));          // two coefficient records
            foreach (int n in new[] { 1, 2 })
            {
                foreach (double d in new[] { n * 1.0, n * 0.1, n * 10.0, n * 0.25 }) b.AddRange(Serializer.serialize(d));
                b.AddRange(Serializer.serialize(n + 6));  // input index
                b.AddRange(Serializer.serialize(n));      // order
            }
            var r = new OutputSimResults.StepwiseRegressionResults(b.ToArray());
            Assert.Equal(OutputSimResults.StepwiseRegressionResults.ResultsStatus.manyIterationsRemoved, r.Status);
            Assert.Equal(0.81, r.RSquared);
            Assert.Equal(2.5, r.EquationConstant);
            Assert.Equal(2, r.Coeffs.Length);
            Assert.Equal(new[] { 2.0, 0.2, 20.0, 0.5 }, new[] { r.Coeffs[1].Equation, r.Coeffs[1].StandardizedB, r.Coeffs[1].Mapped, r.Coeffs[1].SssrFraction });
            Assert.Equal(8, r.Coeffs[1].InputIndex);
            Assert.Equal(2, r.Coeffs[1].SssrOrder);
        }
    }
}
