/* Stand-in for the Windows shell32 call ShellExecute, which Linux lacks. Built as libshell32.so by
   Shell32.csproj and copied beside each program that references that project; Mono resolves the
   code's `Declare ... Lib "shell32.dll"` to it there. Only the form the caller uses (022
   UtilityMethods.OpenFileWithApp: open a file with the application the desktop associates with
   it): the file is handed to xdg-open, started in the background. As on Windows, a value above 32
   means the open was started; 2 (file not found) when the file does not exist, 31 (no
   association) when there is no xdg-open to hand it to. Windows takes "\" as a path separator
   (the callers build their paths with it), so file and directory are read with "/" for "\". */
#include <stdlib.h>
#include <string.h>
#include <unistd.h>
#include <sys/stat.h>
#include <sys/types.h>
#include <sys/wait.h>

/* Turns each "\" of a path into "/", in place. */
static void unix_path(char *path)
{
    for (; *path != '\0'; path++)
        if (*path == '\\') *path = '/';
}

int ShellExecute(int hwnd, const char *operation, const char *winFile, const char *parameters,
                 const char *winDirectory, int showCommand)
{
    struct stat info;
    pid_t child;
    (void)hwnd; (void)operation; (void)parameters; (void)showCommand;
    if (winFile == NULL) return 2;
    char file[strlen(winFile) + 1], directory[winDirectory == NULL ? 1 : strlen(winDirectory) + 1];
    unix_path(strcpy(file, winFile));
    unix_path(strcpy(directory, winDirectory == NULL ? "" : winDirectory));
    if (stat(file, &info) != 0) return 2;
    if (system("command -v xdg-open >/dev/null 2>&1") != 0) return 31;
    child = fork();
    if (child < 0) return 0;
    if (child == 0) {
        /* A second fork leaves xdg-open to init, so the caller never has to wait for it. */
        if (fork() == 0) {
            if (*directory != '\0' && chdir(directory) != 0) _exit(1);
            execlp("xdg-open", "xdg-open", file, (char *)NULL);
            _exit(1);
        }
        _exit(0);
    }
    waitpid(child, NULL, 0);
    return 42;
}
