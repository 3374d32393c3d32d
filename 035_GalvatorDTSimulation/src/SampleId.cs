/*
 * Pairs a sample data type with an index; Asciify renders them as, for example, "type=Output,
 * index=3".
 */
namespace Galvator.DT.Simulation {
    public class SampleId {
        private SampleDataType type;
        private int index;

        public SampleId(SampleDataType _type, int _index) {
            this.type = _type;
            this.index = _index;
        }

        public SampleDataType Type => this.type;

        public int Index => this.index;

        public string Asciify() => "type=" + this.type.ToString() + ", index=" + this.index.ToString();
    }
}
