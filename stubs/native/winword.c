/* Stand-in for Word's executable (WINWORD.EXE) as CheckOfficeBitness starts it: a native
   program, so that the process carries Word's name, which does nothing and waits until it is
   ended. */
#include <unistd.h>

int main(void)
{
    for (;;)
        pause();
}
