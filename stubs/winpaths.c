/* STAND-IN for Windows' path rule that "\" separates folders, for the checks that Mono's own
 * MONO_IOMAP leaves out: under Mono, File.Exists and Directory.Exists stat a relative path such
 * as "C:\Program Files\App" as it is written, so they answer False where Windows answers True.
 * Loaded with LD_PRELOAD by stubs/windows.sh: when stat or lstat finds no file at a path that
 * holds "\", they look again with "/" in its place. */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <string.h>
#include <sys/stat.h>

typedef int (*stat_function)(const char *, struct stat *);

static int look_again(const char *name, const char *path, struct stat *buf)
{
    stat_function real = (stat_function)dlsym(RTLD_NEXT, name);
    int result = real(path, buf);
    size_t length = path ? strlen(path) : 0;
    if (result != 0 && strchr(path ? path : "", '\\') && length < 4096) {
        char mapped[4096];
        for (size_t i = 0; i <= length; i++)
            mapped[i] = path[i] == '\\' ? '/' : path[i];
        int error = errno;
        result = real(mapped, buf);
        if (result != 0)
            errno = error;
    }
    return result;
}

int stat(const char *path, struct stat *buf) { return look_again("stat", path, buf); }
int lstat(const char *path, struct stat *buf) { return look_again("lstat", path, buf); }
