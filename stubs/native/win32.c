/* Stand-in for the two Windows calls the project makes, built as libkernel32.so (loaded with
   LD_PRELOAD, since Mono sends "kernel32.dll" calls into its own process) and as libuser32.so
   (found by Mono for "user32.dll"). */
#include <stddef.h>

/* kernel32: there is no WOW64 here, so no process runs under it. */
int IsWow64Process(void *process, int *wow64Process)
{
    (void)process;
    *wow64Process = 0;
    return 1;
}

/* user32: there are no Windows windows here, so none is found. */
void *FindWindowA(const char *className, const char *windowName)
{
    (void)className;
    (void)windowName;
    return NULL;
}
