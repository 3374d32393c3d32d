/*
 * Kinds of variable: numeric, category, or tag.
 */
namespace Galvator.DecisionTools.NeuralNets
{
    public enum TypeOfVariable : int { NumericVariable, CategoryVariable, TagVariable }
}
