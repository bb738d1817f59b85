/* Stand-in for the Windows user32 call MessageBoxTimeoutA, which Linux lacks. Built as
   libuser32.so by User32.csproj and copied beside each program that references that project;
   Mono resolves the code's DllImport("user32.dll") to it there. Only the form the caller uses
   (022 MsgBoxMethods.MsgBoxTimeout, an unattended program's timed notice): no window is shown;
   the caption and text go to standard error, and after the given milliseconds the call returns
   the timed-out code (32000), as a box nobody answers does. A box without a timeout (-1) returns
   IDOK (1) at once. */
#include <errno.h>
#include <stdio.h>
#include <time.h>

int MessageBoxTimeoutA(int hwnd, const char *text, const char *caption, int type, int languageId,
                       int milliseconds)
{
    struct timespec wait;
    (void)hwnd; (void)type; (void)languageId;
    fprintf(stderr, "%s: %s\n", caption != NULL ? caption : "", text != NULL ? text : "");
    if (milliseconds < 0) return 1;
    wait.tv_sec = milliseconds / 1000;
    wait.tv_nsec = (long)(milliseconds % 1000) * 1000000L;
    /* The runtime's signals may cut the wait short: wait on for what is left. */
    while (nanosleep(&wait, &wait) != 0 && errno == EINTR) { }
    return 32000;
}
