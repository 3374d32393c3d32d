/* Stands in for the distribution tools add-in DTOOLS8_x64.XLL: only the calls the add-ins' jobs make outside a simulation. */
#include <stdint.h>

/* Whether cell formulas are being tested for Risk tokens (the cell colouring turns it on); gives back the state it replaces.
   VB Declare Booleans are 4-byte Win32 BOOLs. */
static int32_t s_TokenTesting;

int32_t RiskCellTokenTestingState(int32_t newState)
{
    return __sync_lock_test_and_set(&s_TokenTesting, newState != 0);
}

/* Whether the add-in is evaluating a formula through Excel (its functions then give static values); gives back the
   state it replaces. VB Declare Shorts are 2-byte. */
static int16_t s_DoingEvaluate;

int16_t RiskDoingEvaluate(int16_t evaluating)
{
    return __sync_lock_test_and_set(&s_DoingEvaluate, evaluating != 0);
}

/* Calls handed an Excel Range. Mono passes the Range as an interface pointer (IDispatch*); the stand-in does not call
   through it (Mono's callable wrapper of the managed Excel stand-in's Range crashes when called), so it answers as an
   XLL that cannot read the cell's number format or its neighbours would. */

/* Whether the cell is formatted as a date: the format cannot be read here, so the cell is taken as a number (FALSE). */
int32_t RiskCellIsFormattedAsDate(void *cell)
{
    return 0;
}

/* Finds the labels of an input cell: no row or column header cell is found (both come back Nothing) and the default
   name the caller passed stays as it is. Gives 0 (the caller ignores the result). */
int32_t Risk4FindLabelWVB(void *inputCell, void **defaultNameString, void **rowHeaderCell, void **colHeaderCell)
{
    if (rowHeaderCell)
        *rowHeaderCell = 0;
    if (colHeaderCell)
        *colHeaderCell = 0;
    return 0;
}
