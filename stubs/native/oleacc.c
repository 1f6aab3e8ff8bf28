/* Stands in for oleacc.dll (accessibility objects of windows). A plain stand-in for a host this
   machine lacks: there are no windows here, so no window has an accessible object. */
#include <stddef.h>

int AccessibleObjectFromWindow(int hwnd, int id, const void *riid, void **ppv)
{
    if (ppv) *ppv = NULL;
    return (int)0x80004005; /* E_FAIL */
}
