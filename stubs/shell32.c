/* Stand-in for the Windows shell's ShellExecuteA (shell32.dll), which SSUtils.OpenLocFile calls
   to open a log file or a PDF with its default program. These machines have no Windows shell:
   it prints what it was asked to open and answers success (a value above 32). */
#include <stdio.h>

void *ShellExecuteA(int hwnd, const char *operation, const char *file, const char *parameters,
                    const char *directory, int show)
{
    printf("ShellExecute stand-in: %s %s%s%s\n", operation && *operation ? operation : "open", file ? file : "",
           parameters ? " " : "", parameters ? parameters : "");
    fflush(stdout);
    return (void *)42;
}
