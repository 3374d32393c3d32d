/*
 * Supplies error keys as read-only strings, and each property returns a fixed literal. The
 * engine's throw sites use the same text, as the empty-name check in SignalSize does.
 */
namespace Galvator.DecisionTools.NeuralEngine
{
    /// <summary>
    /// Instances hold no state, so any new instance gives the same keys.
    /// </summary>
    internal class NNDKErrorMessages
    {
        public string NeuralNetEngine_DebugFileOpen_Error
        {
            get
            {
                return "NeuralNetEngine_DebugFileOpen_Error";
            }
        }
        public string NeuralNetEngine__DisposedOf
        {
            get
            {
                return "NeuralNetEngine__DisposedOf";
            }
        }
        public string NeuralNetEngine_SignalIn_BadParams
        {
            get
            {
                return "NeuralNetEngine_SignalIn_BadParams";
            }
        }
        public string NeuralNetEngine_SignalIn_SignalReadErr
        {
            get
            {
                return "NeuralNetEngine_SignalIn_SignalReadErr";
            }
        }
        public string NeuralNetEngine_SignalOut_BadParams
        {
            get
            {
                return "NeuralNetEngine_SignalOut_BadParams";
            }
        }
        public string NeuralNetEngine__NamedSignalMissing
        {
            get
            {
                // The returned key contains SignalOut, so it differs from this property's name;
                // code that compares message text must use the returned value.
                return "NeuralNetEngine_SignalOut__NamedSignalMissing";
            }
        }
        public string NeuralNetEngine_SignalOut_ArrayTooSmall
        {
            get
            {
                return "NeuralNetEngine_SignalOut_ArrayTooSmall";
            }
        }
    }
}
