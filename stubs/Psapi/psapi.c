/* Stand-in for the Windows Psapi.dll, built as libPsapi.so beside TMtoImage.exe, where Mono
   looks for Psapi.dll. EmptyWorkingSet trims this process's heap and reports success. */
#include <malloc.h>

int EmptyWorkingSet(void *hProcess)
{
    (void)hProcess;
    malloc_trim(0);
    return 1;
}
