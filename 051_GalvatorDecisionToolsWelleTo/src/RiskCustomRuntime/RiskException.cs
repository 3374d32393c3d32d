using System;

namespace Galvator.DecisionTools.RiskCustomRuntime
{
    /// <summary>Base of every error the custom runtime reports.</summary>
    public class RiskException : Exception
    {
        public RiskException(string p_Message) : base(p_Message) { }
        public RiskException(string p_Message, Exception p_Inner) : base(p_Message, p_Inner) { }
    }

    /// <summary>Any other failure, passed on as a RiskException.</summary>
    public class RiskExceptionOther : RiskException
    {
        public RiskExceptionOther(string p_Message) : base(p_Message) { }
        public RiskExceptionOther(Exception p_Inner) : base(p_Inner.Message, p_Inner) { }
    }

    /// <summary>The runtime's installation is missing.</summary>
    public class RiskExceptionAtRiskNotInstalled : RiskException
    {
        public RiskExceptionAtRiskNotInstalled(string p_Message) : base(p_Message) { }
    }

    /// <summary>A component could not be loaded, or is not the version this library was built with.</summary>
    public class RiskExceptionFailureToLoadComponent : RiskException
    {
        public RiskExceptionFailureToLoadComponent(string p_Message) : base(p_Message) { }
    }

    /// <summary>An argument holds a value its enumeration does not list.</summary>
    public class RiskExceptionArgumentNotListedInEnumeration : RiskException
    {
        public RiskExceptionArgumentNotListedInEnumeration(string p_ArgumentName, string p_EnumerationName, object p_Value)
            : base("Argument " + p_ArgumentName + " has the value " + p_Value + ", which " + p_EnumerationName + " does not list.") { }
    }
}
