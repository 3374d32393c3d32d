using System;

// Code which keeps track of when a net quits improving.

class ErrorChangeTracker
{

int _comparisonDistance;
double _percentImprovement;
/// <summary>
/// Ring buffer of _comparisonDistance + 1 slots, with item n at n % (distance + 1), so writing item
/// n never overwrites item n - distance. With distance 5, item 10 goes to slot 4 and item 5 stays
/// in slot 5.
/// </summary>
double[] _errorValues;
long _numberOfLastItem;
double _lastError;

// PUBLIC/INTERNAL FUNCTIONALITY

// comparisonDistance is how many epochs (plus 1) to hang onto in a history
// percentImprovement is the percent by which the rms must be < than rms at the history event 
//	selected by comparisonDistance
internal ErrorChangeTracker(int comparisonDistance, double percentImprovement)
{_comparisonDistance = comparisonDistance;
_percentImprovement = percentImprovement;
_errorValues = new double[_comparisonDistance + 1];

for(int index = 0; index < _comparisonDistance + 1; index ++)
_errorValues[index] = double.NaN;

_numberOfLastItem = -1;
_lastError = double.NaN;}

// Records the error for itemNumber and tells whether the error has failed to improve by _percentImprovement
// percent over the error recorded _comparisonDistance items earlier. Skipped item numbers are filled
// with the last error passed; an item number passed again is ignored.
internal bool AddItemAndTellWhetherToStop(long itemNumber, double error)
{if(itemNumber < _numberOfLastItem)
throw new Exception("ErrorChangeTracker: itemNumber < _numberOfLastItem");

// A repeated item number returns without recording its new error.
if(itemNumber == _numberOfLastItem)
return false;

// Fill any gap in the consecutive history with the last error value
while(_numberOfLastItem < itemNumber - 1)
AddConsecutiveItem(_numberOfLastItem + 1, _lastError);

// Record the passed error value for this item number in the consecutive history
AddConsecutiveItem(itemNumber, error);

// A NaN error is still recorded but never causes a stop. Gaps filled before any real error also
// hold NaN.
if(double.IsNaN(error))
return false;
// Fewer than _comparisonDistance earlier items exist, so there is nothing to compare against yet.
if(itemNumber < _comparisonDistance)
return false;

// Check whether current error value is better than the error value long ago in the history
long earlierItemNumber = itemNumber - _comparisonDistance;
double earlierError = _errorValues[earlierItemNumber % (_comparisonDistance + 1)];

if(double.IsNaN(earlierError))
return false;

// Stops unless the error fell by at least the percentage. At 10 percent with an earlier error of
// 0.20, the threshold is 0.18, so 0.19 stops and 0.17 continues.
return (error > earlierError*(1 - _percentImprovement/100));}

void AddConsecutiveItem(long itemNumber, double error)
{if(itemNumber != _numberOfLastItem+1)
throw new Exception("ErrorChangeTracker error: passed item is not consecutive");

_numberOfLastItem = itemNumber;
_lastError = error;

_errorValues[_numberOfLastItem % (_comparisonDistance + 1)] = _lastError;}

}
