/*
 * Stand-in for the Windows kernel32 calls that this project makes: clrguess's IniFile
 * (GetPrivateProfileString) and the Munsell Data form's WindowsAPIs (pipes and processes), done
 * on POSIX files, pipes and processes. The build puts it as libkernel32.so beside each assembly
 * that calls kernel32, where Mono finds it.
 * A pipe handle is its file descriptor; a process handle is the negated process id.
 */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <fcntl.h>
#include <libgen.h>
#include <limits.h>
#include <stdint.h>
#include <stdio.h>
#include <string.h>
#include <strings.h>
#include <sys/ioctl.h>
#include <sys/wait.h>
#include <time.h>
#include <unistd.h>

typedef int BOOL;
typedef uint32_t DWORD;
typedef void *HANDLE;

typedef struct {
    DWORD nLength;
    void *lpSecurityDescriptor;
    BOOL bInheritHandle;
} SECURITY_ATTRIBUTES;

typedef struct {
    DWORD cb;
    char *lpReserved, *lpDesktop, *lpTitle;
    DWORD dwX, dwY, dwXSize, dwYSize, dwXCountChars, dwYCountChars, dwFillAttribute, dwFlags;
    unsigned short wShowWindow, cbReserved2;
    void *lpReserved2;
    HANDLE hStdInput, hStdOutput, hStdError;
} STARTUPINFO;

typedef struct {
    HANDLE hProcess, hThread;
    DWORD dwProcessId, dwThreadId;
} PROCESS_INFORMATION;

#define STARTF_USESTDHANDLES 0x100
#define WAIT_OBJECT_0 0
#define WAIT_TIMEOUT 0x102

#define FD(h) ((int)(intptr_t)(h))

/* Reads key from [section] of the file at path (with \ as the folder separator); the default
 * when it is missing. Copies at most size - 1 characters and returns how many it copied. */
DWORD GetPrivateProfileString(const char *section, const char *key, const char *def,
                              char *returned, DWORD size, const char *path)
{
    char file[4096], line[4096], current[4096] = "", found[4096];
    const char *value = def ? def : "";
    snprintf(file, sizeof file, "%s", path);
    for (char *p = file; *p; p++)
        if (*p == '\\') *p = '/';
    FILE *f = fopen(file, "r");
    while (f && fgets(line, sizeof line, f)) {
        line[strcspn(line, "\r\n")] = 0;
        char *end = strchr(line, ']'), *eq = strchr(line, '=');
        if (line[0] == '[' && end) {
            *end = 0;
            snprintf(current, sizeof current, "%s", line + 1);
        } else if (line[0] != ';' && eq && strcasecmp(current, section) == 0) {
            *eq = 0;
            if (strcasecmp(line, key) == 0) {
                value = strcpy(found, eq + 1);
                break;
            }
        }
    }
    if (f) fclose(f);
    if (size == 0) return 0;
    size_t n = strlen(value);
    if (n > size - 1) n = size - 1;
    memcpy(returned, value, n);
    returned[n] = 0;
    return (DWORD)n;
}

BOOL CreatePipe(HANDLE *readEnd, HANDLE *writeEnd, SECURITY_ATTRIBUTES *attributes, DWORD size)
{
    int fds[2];
    if (pipe2(fds, attributes && attributes->bInheritHandle ? 0 : O_CLOEXEC) != 0) return 0;
    *readEnd = (HANDLE)(intptr_t)fds[0];
    *writeEnd = (HANDLE)(intptr_t)fds[1];
    return 1;
}

/* Within this process only: both process handles are taken to be this one. */
BOOL DuplicateHandle(HANDLE sourceProcess, HANDLE source, HANDLE targetProcess, HANDLE *target,
                     DWORD access, BOOL inherit, DWORD options)
{
    int fd = fcntl(FD(source), inherit ? F_DUPFD : F_DUPFD_CLOEXEC, 3);
    if (fd < 0) return 0;
    *target = (HANDLE)(intptr_t)fd;
    return 1;
}

/* Runs the command line's program, found by its file name beside this library, else on the PATH,
 * with the STARTUPINFO's standard handles and no other open handle of this process. */
BOOL CreateProcess(const char *application, const char *commandLine, SECURITY_ATTRIBUTES *process,
                   SECURITY_ATTRIBUTES *thread, BOOL inherit, DWORD flags, void *environment,
                   const char *directory, STARTUPINFO *startup, PROCESS_INFORMATION *information)
{
    char name[4096], program[8192];
    Dl_info self;
    snprintf(name, sizeof name, "%s", application ? application : commandLine);
    name[strcspn(name, " ")] = 0;
    char *file = strrchr(name, '\\') ? strrchr(name, '\\') + 1 : name;
    snprintf(program, sizeof program, "%s", file);
    if (dladdr((void *)CreateProcess, &self) && self.dli_fname) {
        char here[4096];
        snprintf(here, sizeof here, "%s", self.dli_fname);
        snprintf(program, sizeof program, "%s/%s", dirname(here), file);
        if (access(program, X_OK) != 0) snprintf(program, sizeof program, "%s", file);
    }
    pid_t pid = fork();
    if (pid < 0) return 0;
    if (pid == 0) {
        if (startup->dwFlags & STARTF_USESTDHANDLES) {
            dup2(FD(startup->hStdInput), 0);
            dup2(FD(startup->hStdOutput), 1);
            dup2(FD(startup->hStdError), 2);
        }
        closefrom(3);
        execlp(program, file, (char *)NULL);
        _exit(127);
    }
    information->hProcess = (HANDLE)(intptr_t)-pid;
    information->hThread = NULL;
    information->dwProcessId = (DWORD)pid;
    information->dwThreadId = 0;
    return 1;
}

BOOL CloseHandle(HANDLE handle)
{
    if ((intptr_t)handle < 0) return 1;
    return handle != NULL && (intptr_t)handle <= INT_MAX && close(FD(handle)) == 0;
}

/* WriteFile's writes so far, and those that the calling thread's waits have seen. */
static unsigned writes;
static __thread unsigned writesSeen;

BOOL WriteFile(HANDLE file, const char *buffer, DWORD count, DWORD *written, void *overlapped)
{
    DWORD total = 0;
    while (total < count) {
        ssize_t n = write(FD(file), buffer + total, count - total);
        if (n < 0) return 0;
        total += (DWORD)n;
    }
    if (written) *written = total;
    __atomic_add_fetch(&writes, 1, __ATOMIC_SEQ_CST);
    return 1;
}

BOOL ReadFile(HANDLE file, char *buffer, DWORD count, DWORD *bytesRead, void *overlapped)
{
    ssize_t n = read(FD(file), buffer, count);
    if (n < 0) return 0;
    if (bytesRead) *bytesRead = (DWORD)n;
    return 1;
}

/* Tells the bytes waiting in the pipe; copies none of them. */
BOOL PeekNamedPipe(HANDLE pipe, void *buffer, DWORD size, DWORD *bytesRead, DWORD *available,
                   DWORD *left)
{
    int waiting;
    if (ioctl(FD(pipe), FIONREAD, &waiting) != 0) return 0;
    if (bytesRead) *bytesRead = 0;
    if (available) *available = (DWORD)waiting;
    if (left) *left = 0;
    return 1;
}

/* A process handle is signalled once its process has ended; a pipe handle never is. A handle that
 * is none of these, such as the event that the Munsell Data form sets right after each write, is
 * taken as signalled once WriteFile has written since the calling thread's last wait returned for
 * such a handle, so that each form's output thread sees every write. */
DWORD WaitForMultipleObjects(DWORD count, const HANDLE *handles, BOOL all, DWORD milliseconds)
{
    struct timespec tick = {0, 10 * 1000 * 1000};
    for (DWORD waited = 0;; waited += 10) {
        unsigned written = __atomic_load_n(&writes, __ATOMIC_SEQ_CST);
        for (DWORD i = 0; i < count; i++) {
            if ((intptr_t)handles[i] < 0 && waitpid(-(pid_t)(intptr_t)handles[i], NULL, WNOHANG) != 0)
                return WAIT_OBJECT_0 + i;
            if ((intptr_t)handles[i] > INT_MAX && writesSeen != written) {
                writesSeen = written;
                return WAIT_OBJECT_0 + i;
            }
        }
        if (waited >= milliseconds) return WAIT_TIMEOUT;
        nanosleep(&tick, NULL);
    }
}
