/* Stands in for the distribution tools add-in DTOOLS8_x64.XLL: only the calls the Risk add-in's jobs make outside a simulation. */
#include <stdint.h>

/* Whether cell formulas are being tested for Risk tokens (the cell colouring turns it on); gives back the state it replaces.
   VB Declare Booleans are 4-byte Win32 BOOLs. */
static int32_t s_TokenTesting;

int32_t RiskCellTokenTestingState(int32_t newState)
{
    return __sync_lock_test_and_set(&s_TokenTesting, newState != 0);
}
