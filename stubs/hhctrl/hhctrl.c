/* Stand-in for Windows HTML Help (hhctrl.ocx), a Windows DLL that is not here: HtmlHelpA opens no
   window; it prints which help file, command and topic it was asked for. */
#include <stdint.h>
#include <stdio.h>

intptr_t HtmlHelpA(intptr_t hwndCaller, const char *pszFile, unsigned int uCommand, uintptr_t dwData)
{
    printf("HtmlHelpA: file %s, command %u, topic %lu\n", pszFile, uCommand, (unsigned long)dwData);
    fflush(stdout);
    return 0;
}
