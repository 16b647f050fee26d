/* Stand-in for Windows' winspool SetDefaultPrinter (clsFuncoes.SetarImpressoraPadrao), which Linux lacks: makes
 * the named CUPS queue the user's default with lpoptions -d; TRUE when CUPS accepted it (the queue exists). */
#include <stdlib.h>
#include <sys/wait.h>
#include <fcntl.h>
#include <unistd.h>

int SetDefaultPrinter(const char *name) {
    if (name == NULL || name[0] == 0) return 0;
    pid_t pid = fork();
    if (pid == 0) {
        int nada = open("/dev/null", 1);
        if (nada >= 0) { dup2(nada, 1); dup2(nada, 2); }
        execlp("lpoptions", "lpoptions", "-d", name, (char *)NULL);
        _exit(127);
    }
    int status = 0;
    if (pid < 0 || waitpid(pid, &status, 0) < 0) return 0;
    return WIFEXITED(status) && WEXITSTATUS(status) == 0;
}
