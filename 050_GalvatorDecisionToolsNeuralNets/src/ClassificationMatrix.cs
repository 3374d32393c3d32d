using System;
using System.Collections;
using System.Runtime.CompilerServices;		// Needed for the MethodImpl attribute
using System.Runtime.InteropServices;	// Needed for ClassInterface attribute

namespace Galvator.DecisionTools.NeuralNets
{

/// <summary>
/// Counts actual against predicted categories. Each count lives in the _testingOutputCounter of a
/// separate copy of the valid categories, not in the categories passed in.
/// </summary>
[ClassInterface(ClassInterfaceType.None)]
public sealed class ClassificationMatrix : IClassificationMatrix
{

// INTERNAL DATA MEMBERS

internal VariableCategories _validCategories;

// A copy of the valid categories, each of which is used as a counter of the cases whose actual
// dependent variable value is that category:
//		_countsForActualCategories[actualCategory]._testingOutputCounter
internal VariableCategories _countsForActualCategories;

// Used the same way as _countsForActualCategories, except that each counter holds the number
// of times that the category was predicted.
internal VariableCategories _countsForPredictedCategories;

// For each actual category name, a copy of the valid categories whose counters hold the number of
// times each category was predicted for cases of that actual category.
internal Hashtable _countsForActualPredictedCombinations;

// PUBLIC/INTERNAL FUNCTIONALITY

internal ClassificationMatrix(VariableCategories validCategories)
{_validCategories = (VariableCategories)validCategories.Copy();
_countsForActualCategories = (VariableCategories)validCategories.Copy();
_countsForPredictedCategories = (VariableCategories)validCategories.Copy();
// Row lookups ignore case under GlobalItems.StringComparisonCulture, so "cancelled" finds the row
// for "Cancelled". Because Hashtable.Add throws on a duplicate key, two valid categories that
// differ only in case make this constructor throw.
_countsForActualPredictedCombinations = new Hashtable(StringComparer.Create(GlobalItems.StringComparisonCulture, true));

// Each actual category gets its own Copy() as its row of predicted-category counters.
foreach(VariableCategory category in _validCategories)
_countsForActualPredictedCombinations.Add(category.Name, validCategories.Copy());}

public VariableCategories ValidCategories
{get{return _validCategories;}}

// Return the count of the number of times that a case with dependent variable type categoryName was encountered
// while generating this classification matrix.
public int GetCountOfCategoryMembers(string categoryName)
{
// Check that the requested category is valid
if (!_validCategories.Contains(categoryName))
throw new Exception(categoryName + " is not a valid dependent variable category");

// Validating first turns an unknown name into an error that names it.
return _countsForActualCategories[categoryName]._testingOutputCounter;}

// Return the count of the number of times that a net predicted the category categoryName.
public int GetCountOfCategoryPredictions(string categoryName)
{
// Check that the requested category is valid
if (!_validCategories.Contains(categoryName))
throw new Exception(categoryName + " is not a valid dependent variable category");

return _countsForPredictedCategories[categoryName]._testingOutputCounter;}

// Return the count of the number of times that a net, when given a case with dependent variable type
// actualCategory, predicted the category predictedCategory. That is,
// GetCountOfCategoryPredictionsForCategoryMembers("Cancelled", "Uncancelled") returns the number of times
// that a case with dependent variable type Cancelled was given to a net, and when that net predicted (correctly or
// incorrectly) that case to be Uncancelled.
public int GetCountOfCategoryPredictionsForCategoryMembers(string actualCategory, string predictedCategory)
{
// Check that the requested categories are valid
if (!_validCategories.Contains(actualCategory))
throw new Exception(actualCategory + " is not a valid dependent variable category");
if (!_validCategories.Contains(predictedCategory))
throw new Exception(predictedCategory + " is not a valid dependent variable category");

// The row is chosen by the actual category and the column by the predicted one. Entries where the
// two names are equal count correct predictions.
return ((VariableCategories)_countsForActualPredictedCombinations[actualCategory])[predictedCategory]._testingOutputCounter;}

}
}
