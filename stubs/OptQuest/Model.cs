// Stands in for the OptQuest optimization engine: variables, constraints, requirements, objectives, solutions and errors.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text.RegularExpressions;

namespace com.opttek.optquest
{
    /// <summary>Error raised by the engine; ErrorNumber -1201 means the constraints cannot be met.</summary>
    public class COptQuestException : Exception
    {
        private readonly int m_ErrorNumber;
        public COptQuestException(int errorNumber, string message) : base(message) { m_ErrorNumber = errorNumber; }
        public int ErrorNumber() { return m_ErrorNumber; }
    }

    /// <summary>A decision variable. Step 0 is continuous; Integral rounds to whole numbers.</summary>
    public abstract class COptQuestVariable
    {
        internal readonly string Name;
        internal double Min, Max, Step;
        internal bool Integral, Permutation, UserControlled;
        protected COptQuestVariable(string name, double min, double max, double step)
        {
            Name = name; Min = Math.Min(min, max); Max = Math.Max(min, max); Step = step;
        }
        public string GetName() { return Name; }

        /// <summary>Moves a value onto the variable's domain: inside the bounds and on its step grid.</summary>
        internal double Snap(double v)
        {
            if (Permutation || UserControlled) return v;
            if (double.IsNaN(v)) v = Min;
            v = Math.Max(Min, Math.Min(Max, v));
            if (Integral)
            {
                v = Math.Round(v);
                if (v < Min) v += 1;
                if (v > Max) v -= 1;
            }
            else if (Step > 0)
            {
                v = Min + Math.Round((v - Min) / Step) * Step;
                if (v > Max + 1e-12) v -= Step;
            }
            return v;
        }

        /// <summary>Number of values the variable can take, or +infinity when continuous.</summary>
        internal double DomainSize()
        {
            if (Integral) return Math.Floor(Max) - Math.Ceiling(Min) + 1;
            if (Step > 0) return Math.Floor((Max - Min) / Step + 1e-9) + 1;
            return double.PositiveInfinity;
        }
    }

    public class COptQuestContinuousVariable : COptQuestVariable
    {
        public COptQuestContinuousVariable(string name, double min, double max) : base(name, min, max, 0) { }
    }

    public class COptQuestIntegerVariable : COptQuestVariable
    {
        public COptQuestIntegerVariable(string name, double min, double max) : base(name, min, max, 1) { Integral = true; }
    }

    public class COptQuestDiscreteVariable : COptQuestVariable
    {
        public COptQuestDiscreteVariable(string name, double min, double max, double step) : base(name, min, max, step)
        {
            if (!(step > 0)) throw new COptQuestException(-1000, "Discrete variable " + name + " needs a positive step.");
        }
    }

    public class COptQuestDesignVariable : COptQuestDiscreteVariable
    {
        public COptQuestDesignVariable(string name, double min, double max, double step) : base(name, min, max, step) { }
    }

    /// <summary>One position of the permutation formed by all permutation variables of the optimization.</summary>
    public class COptQuestPermutationVariable : COptQuestVariable
    {
        public COptQuestPermutationVariable(string name) : base(name, 0, 0, 0) { Permutation = true; }
    }

    /// <summary>A variable whose value the caller sets on each solution during Evaluate.</summary>
    public class COptQuestUserControlledVariable : COptQuestVariable
    {
        public COptQuestUserControlledVariable(string name) : base(name, double.NegativeInfinity, double.PositiveInfinity, 0) { UserControlled = true; }
    }

    /// <summary>Linear constraint sum(coef * variable) (sense) right-hand side. Sense -1 is &lt;=, 0 is =, 1 is &gt;=.</summary>
    public abstract class COptQuestConstraint
    {
        internal readonly string Name;
        internal readonly List<KeyValuePair<COptQuestVariable, double>> Terms = new List<KeyValuePair<COptQuestVariable, double>>();
        internal int Sense;
        internal double[] Rhs;
        internal int RhsIndex;
        internal double Tolerance = 1e-9;
        protected COptQuestConstraint(string name, int sense, double rhs) { Name = name; Sense = sense; Rhs = new[] { rhs }; }

        public string GetName() { return Name; }
        public void AddVariable(COptQuestVariable variable, double coefficient)
        {
            if (variable == null) throw new ArgumentNullException(nameof(variable));
            Terms.Add(new KeyValuePair<COptQuestVariable, double>(variable, coefficient));
        }
        public void SetTolerance(double tolerance) { Tolerance = Math.Abs(tolerance); }

        internal double CurrentRhs { get { return Rhs[RhsIndex]; } }
        internal bool UsesUserControlledVariable { get { return Terms.Any(t => t.Key.UserControlled); } }

        /// <summary>How far the left-hand side lies outside the allowed side beyond the tolerance (0 when met).</summary>
        internal double Excess(Func<COptQuestVariable, double> value)
        {
            double lhs = 0;
            foreach (var t in Terms) lhs += t.Value * value(t.Key);
            if (double.IsNaN(lhs)) return double.PositiveInfinity;
            double d = lhs - CurrentRhs;
            double e = Sense < 0 ? d : Sense > 0 ? -d : Math.Abs(d);
            return Math.Max(0, e - Tolerance);
        }
    }

    public class COptQuestLEConstraint : COptQuestConstraint
    {
        public COptQuestLEConstraint(string name, double rhs) : base(name, -1, rhs) { }
    }

    public class COptQuestGEConstraint : COptQuestConstraint
    {
        public COptQuestGEConstraint(string name, double rhs) : base(name, 1, rhs) { }
    }

    public class COptQuestEQConstraint : COptQuestConstraint
    {
        public COptQuestEQConstraint(string name, double rhs) : base(name, 0, rhs) { }
    }

    /// <summary>
    /// A linear constraint written as text: "2.5*x1 + -3*x2 &lt;= 10", or with a list of right-hand sides
    /// "v &gt;= (10,20,30)" that ChangeVariableConstraint steps through. Variables are named as added.
    /// </summary>
    public class COptQuestStringConstraint : COptQuestConstraint
    {
        internal readonly string Expression;
        internal bool Resolved;
        public COptQuestStringConstraint(string name, string expression) : base(name, 0, 0) { Expression = expression ?? ""; }

        /// <summary>Parses the expression against the optimization's variables.</summary>
        internal void Resolve(IList<COptQuestVariable> variables)
        {
            if (Resolved) return;
            var m = Regex.Match(Expression, @"(<=|>=|=<|=>|<|>|=)");
            if (!m.Success) throw new COptQuestException(-1000, "Constraint " + Name + " has no comparison operator: " + Expression);
            string op = m.Value, lhs = Expression.Substring(0, m.Index), rhs = Expression.Substring(m.Index + op.Length).Trim();
            Sense = op.Contains("<") ? -1 : op.Contains(">") ? 1 : 0;
            if (rhs.StartsWith("(") && rhs.EndsWith(")")) rhs = rhs.Substring(1, rhs.Length - 2);
            Rhs = rhs.Split(',').Select(s => ParseNumber(s)).ToArray();
            Terms.Clear();
            foreach (string raw in Regex.Split(lhs, @"\s\+\s"))
            {
                string term = raw.Trim();
                if (term.Length == 0) continue;
                double coef = 1;
                int star = term.IndexOf('*');
                if (star >= 0) { coef = ParseNumber(term.Substring(0, star)); term = term.Substring(star + 1).Trim(); }
                else if (term.StartsWith("-")) { coef = -1; term = term.Substring(1).Trim(); }
                var v = variables.FirstOrDefault(x => string.Equals(x.Name, term, StringComparison.OrdinalIgnoreCase));
                if (v == null) throw new COptQuestException(-1000, "Constraint " + Name + " names an unknown variable: " + term);
                AddVariable(v, coef);
            }
            RhsIndex = 0;
            Resolved = true;
        }

        private double ParseNumber(string s)
        {
            double d;
            if (!double.TryParse(s.Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, out d))
                throw new COptQuestException(-1000, "Constraint " + Name + " has a bad number: " + s);
            return d;
        }
    }

    /// <summary>A bound on a value the caller computes for each solution (SetRequirementValue).</summary>
    public abstract class COptQuestRequirement
    {
        internal readonly string Name;
        internal readonly double Lower, Upper;
        internal double Tolerance;
        protected COptQuestRequirement(string name, double lower, double upper) { Name = name; Lower = lower; Upper = upper; }
        public void SetTolerance(double tolerance) { Tolerance = Math.Abs(tolerance); }

        internal double Excess(double value)
        {
            if (double.IsNaN(value)) return double.PositiveInfinity;
            return Math.Max(0, Math.Max(Lower - value, value - Upper) - Tolerance);
        }
    }

    public class COptQuestLowerRequirement : COptQuestRequirement
    {
        public COptQuestLowerRequirement(string name, double lower) : base(name, lower, double.PositiveInfinity) { }
    }

    public class COptQuestUpperRequirement : COptQuestRequirement
    {
        public COptQuestUpperRequirement(string name, double upper) : base(name, double.NegativeInfinity, upper) { }
    }

    public class COptQuestDualRequirement : COptQuestRequirement
    {
        public COptQuestDualRequirement(string name, double lower, double upper) : base(name, lower, upper) { }
    }

    public abstract class COptQuestObjective
    {
        internal readonly string Name;
        internal bool Maximize;
        protected COptQuestObjective(string name) { Name = name; }
        public void SetMaximize() { Maximize = true; }
        public void SetMinimize() { Maximize = false; }
    }

    /// <summary>An objective whose value the caller sets on each solution (SetObjectiveValue).</summary>
    public class COptQuestUserControlledObjective : COptQuestObjective
    {
        public COptQuestUserControlledObjective(string name) : base(name) { }
    }

    /// <summary>A linear objective the engine computes itself from the variables.</summary>
    public class COptQuestObjectiveFunction : COptQuestObjective
    {
        internal readonly List<KeyValuePair<COptQuestVariable, double>> Terms = new List<KeyValuePair<COptQuestVariable, double>>();
        public COptQuestObjectiveFunction(string name) : base(name) { }
        public void AddVariable(COptQuestVariable variable, double coefficient)
        {
            if (variable == null) throw new ArgumentNullException(nameof(variable));
            Terms.Add(new KeyValuePair<COptQuestVariable, double>(variable, coefficient));
        }
    }

    /// <summary>A set of variable values proposed by the engine (or suggested by the caller), with its results.</summary>
    public class COptQuestSolution
    {
        internal readonly COptQuestOptimization Owner;
        internal readonly int Iteration;
        internal readonly Dictionary<COptQuestVariable, double> Values = new Dictionary<COptQuestVariable, double>();
        internal readonly Dictionary<COptQuestObjective, double> Objectives = new Dictionary<COptQuestObjective, double>();
        internal readonly Dictionary<COptQuestRequirement, double> Requirements = new Dictionary<COptQuestRequirement, double>();
        internal bool Complete, Feasible;
        internal double Objective = double.NaN, Violation = double.PositiveInfinity;
        internal COptQuestSolution(COptQuestOptimization owner, int iteration) { Owner = owner; Iteration = iteration; }

        public int GetIteration() { return Iteration; }
        public bool IsFeasible() { return Feasible; }
        /// <summary>Whether the value set for one requirement meets it.</summary>
        public bool IsFeasible(COptQuestRequirement requirement)
        {
            double v;
            return requirement != null && Requirements.TryGetValue(requirement, out v) && requirement.Excess(v) <= 0;
        }
        public double GetVariableValue(COptQuestVariable variable)
        {
            double v;
            if (variable == null || !Values.TryGetValue(variable, out v))
                throw new COptQuestException(-1100, "The solution holds no value for variable " + variable?.Name);
            return v;
        }
        public void SetVariableValue(COptQuestVariable variable, double value)
        {
            if (variable == null) throw new ArgumentNullException(nameof(variable));
            Values[variable] = value;
        }
        public void SetObjectiveValue(COptQuestObjective objective, double value)
        {
            if (objective == null) throw new ArgumentNullException(nameof(objective));
            Objectives[objective] = value;
        }
        public void SetRequirementValue(COptQuestRequirement requirement, double value)
        {
            if (requirement == null) throw new ArgumentNullException(nameof(requirement));
            Requirements[requirement] = value;
        }
    }
}

namespace OptQuestNET
{
    public static class OptQuestSolver
    {
        /// <summary>How compared solutions are chosen; NOTHING_SPECIFIED leaves the engine's default.</summary>
        public enum ComparisonOpt_Type { NOTHING_SPECIFIED = 0 }
    }
}
