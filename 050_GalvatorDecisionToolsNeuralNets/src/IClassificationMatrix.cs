/*
 * Read-only confusion counts for a category prediction: how many cases belong to a category, how
 * many were predicted as it, and the count for each actual and predicted pair.
 */
using System;
using System.Runtime.InteropServices;
using Galvator.DecisionTools.NeuralNets;

namespace Galvator.DecisionTools.NeuralNets
{
    // COM interface
    [Guid("E8F87C7A-F25D-4474-A285-8DCE98EE0CCC")]
    public interface IClassificationMatrix
    {
        VariableCategories ValidCategories { get; }
        int GetCountOfCategoryMembers(string categoryName);
        int GetCountOfCategoryPredictions(string categoryName);
        int GetCountOfCategoryPredictionsForCategoryMembers(string actualCategory, string predictedCategory);
    }

}
