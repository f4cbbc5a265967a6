/* Stand-in for the Windows shell (shell32.dll), which Mono does not have; see the README.
 * Built into libshell32.so, where Mono looks for "shell32.dll" on LD_LIBRARY_PATH. It exports
 * ShellExecuteA alone and opens nothing: it appends one line "<operation> <file>" to shell32.log
 * in the current directory and returns a success value (above 32). */
#include <stdio.h>

int ShellExecuteA(int hwnd, const char *operation, const char *file, const char *parameters,
                  const char *directory, int show_cmd)
{
    FILE *log = fopen("shell32.log", "a");

    if (log == NULL)
        return 2; /* file not found */
    fprintf(log, "%s %s\n", operation ? operation : "", file ? file : "");
    fclose(log);
    return 42;
}
