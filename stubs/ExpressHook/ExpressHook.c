/* Stands in for ExpressHook.dll with Outlook Express behind it (Windows), only EnableAddin and
   DisableAddin as AltaVel's OEAddInClass declares them. Between the two calls a thread of its own
   watches the spool folder that the environment variable EXPRESSHOOK_SPOOL names, as Outlook
   Express's new mail and toolbar would reach the hook:
   - a message file (name ending ".eml": raw text, headers, a blank line, the body) goes through the
     NewMail callback; the text it returns (the message itself when it returns none) is written
     under the same name to the folder "store" beside the spool folder, and the file leaves the spool;
   - an action file (name ending ".act") holding a number calls the hook callback with that number,
     as the toolbar's buttons do (for 1 and 2 the hook has put the message's sender on the clipboard
     first); the file then leaves the spool.
   Files are taken in name order; other names are left alone (write "x.tmp", then rename it).
   Built by build.sh as dist/libExpressHook.so. */
#define _DEFAULT_SOURCE
#include <dirent.h>
#include <libgen.h>
#include <limits.h>
#include <pthread.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/stat.h>
#include <unistd.h>

typedef int (*HookCallBack)(void *pInstance, intptr_t intActionID);
typedef char *(*NewMail)(void *pInstance, const char *strData);

static HookCallBack hook_callback;
static NewMail new_mail;
static void *instance;
static char spool[PATH_MAX], store[PATH_MAX];
static volatile int running;
static pthread_t watcher;

static int ends_with(const char *name, const char *suffix)
{
    size_t n = strlen(name), s = strlen(suffix);
    return n > s && strcmp(name + n - s, suffix) == 0;
}

static char *read_file(const char *path)
{
    FILE *f = fopen(path, "rb");
    char *text;
    long len;

    if (f == NULL) return NULL;
    fseek(f, 0, SEEK_END);
    len = ftell(f);
    fseek(f, 0, SEEK_SET);
    text = malloc(len + 1);
    if (text != NULL) text[fread(text, 1, len, f)] = '\0';
    fclose(f);
    return text;
}

static void take_message(const char *path, const char *name)
{
    char target[PATH_MAX], part[PATH_MAX];
    char *text = read_file(path), *result;
    FILE *f;

    if (text == NULL) return;
    result = new_mail(instance, text);
    snprintf(target, sizeof target, "%s/%s", store, name);
    snprintf(part, sizeof part, "%s.tmp", target);
    f = fopen(part, "wb");
    if (f != NULL) {
        fputs(result != NULL ? result : text, f);
        fclose(f);
        rename(part, target);
    }
    free(result);   /* the marshaller hands the returned string over in memory the caller frees */
    free(text);
    unlink(path);
}

static void take_action(const char *path)
{
    char *text = read_file(path);

    unlink(path);
    if (text == NULL) return;
    hook_callback(instance, (intptr_t)strtol(text, NULL, 10));
    free(text);
}

static void *watch(void *unused)
{
    struct dirent **names;
    char path[PATH_MAX];
    int i, n;

    (void)unused;
    while (running) {
        n = scandir(spool, &names, NULL, alphasort);
        for (i = 0; i < n; i++) {
            snprintf(path, sizeof path, "%s/%s", spool, names[i]->d_name);
            if (running && ends_with(names[i]->d_name, ".eml")) take_message(path, names[i]->d_name);
            else if (running && ends_with(names[i]->d_name, ".act")) take_action(path);
            free(names[i]);
        }
        if (n >= 0) free(names);
        usleep(200000);
    }
    return NULL;
}

int DisableAddin(void);

int EnableAddin(HookCallBack pEventHandler, void *phInstance, NewMail pNewMail)
{
    const char *folder = getenv("EXPRESSHOOK_SPOOL");
    char parent[PATH_MAX];
    const char *up;

    DisableAddin();   /* a second Enable moves the hook to the new caller */
    if (folder == NULL || *folder == '\0') return 0;
    snprintf(spool, sizeof spool, "%s", folder);
    snprintf(parent, sizeof parent, "%s", folder);
    up = dirname(parent);
    snprintf(store, sizeof store, "%s/store", up);
    mkdir(up, 0777);
    mkdir(spool, 0777);
    mkdir(store, 0777);
    hook_callback = pEventHandler;
    new_mail = pNewMail;
    instance = phInstance;
    running = 1;
    if (pthread_create(&watcher, NULL, watch, NULL) != 0) { running = 0; return 0; }
    return 1;
}

int DisableAddin(void)
{
    if (!running) return 0;
    running = 0;
    pthread_join(watcher, NULL);
    return 1;
}
