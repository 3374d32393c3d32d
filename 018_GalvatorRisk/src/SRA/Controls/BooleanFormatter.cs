using System;

namespace Galvator.Risk.SRA.Controls
{
    /// <summary>
    ///     used to define custom strings to replace TRUE and FALSE in gantt charts
    /// </summary>
    internal class BooleanFormatter : IFormatProvider, ICustomFormatter
    {
        private readonly string m_FalseString;
        private readonly string m_TrueString;

        public BooleanFormatter(string p_TrueString, string p_FalseString)
        {
            m_TrueString = p_TrueString;
            m_FalseString = p_FalseString;
        }

        public string Format(string formatString, object arg, IFormatProvider formatProvider)
        {
            // Any value that Convert.ToBoolean accepts is shown, so nonzero numbers give the true
            // text and null gives the false text.
            return Convert.ToBoolean(arg) ? m_TrueString : m_FalseString;
        }

        /// <summary>
        /// It returns itself for any requested type, so the same object serves as both the provider
        /// and the formatter.
        /// </summary>
        public object GetFormat(Type type)
        {
            return this;
        }
    }
}
