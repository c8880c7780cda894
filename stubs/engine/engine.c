/*
 * Stand-in for engine.dll, the native Windows mail engine that no machine here has. It is not
 * that engine: it holds only the functions the programs call, working on plain files.
 * The folder named by the setting ENGINE_MAILBOXES holds the mailboxes: its subfolder MSOE is the
 * store that the name "MSOE" opens, and every other subfolder is a mailbox. A mailbox's folders are
 * its subfolders, nested; a folder's messages are its .eml files; both are sorted by name.
 * It refuses every registration key, so, unregistered, only the demo mailbox MSOE opens.
 * Mono binds engine.dll's exported names to these functions through engine.config.
 */
#include <dirent.h>
#include <limits.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <sys/stat.h>
#include <unistd.h>

#define TEXT 4018 /* characters of each string field, terminator included */
#define MAX_BOXES 256

typedef struct {
    char Name[TEXT], Path[TEXT], FolderFile[TEXT], Comment[TEXT];
    int Id, ParentId, Index, MailCount, Size;
} TFolderProp;

typedef struct {
    char MessageID[TEXT], Header[TEXT], SenderName[TEXT], SenderAddr[TEXT], RecipientNames[TEXT],
        RecipientAddresses[TEXT], CC[TEXT], CCNames[TEXT], CCAddresses[TEXT], BCC[TEXT],
        BCCNames[TEXT], BCCAddresses[TEXT], Subject[TEXT];
    char NewsGroup, HasAttach;
    unsigned long long Size;
    unsigned int CreateDate[2], RecvDate[2];
} TMailProp;

/* A folder's Id is its index + 1; parent is the parent's Id, 0 for a top-level folder. */
typedef struct { char *path; int parent; } Folder;
typedef struct { Folder *folders; int count; char *dir; int exclusive; } Mailbox;

static Mailbox *boxes[MAX_BOXES]; /* handle h is boxes[h - 1] */

static int by_name(const struct dirent **a, const struct dirent **b)
{
    return strcmp((*a)->d_name, (*b)->d_name);
}

/* The names in dir, sorted, of its subfolders (dirs) or of its .eml files; -1 when unreadable. */
static int entries(const char *dir, int dirs, char ***names)
{
    struct dirent **e;
    int n = scandir(dir, &e, NULL, by_name), k = 0;
    if (n < 0) return -1;
    *names = malloc(sizeof(char *) * (n + 1));
    for (int i = 0; i < n; i++) {
        char path[PATH_MAX];
        struct stat st;
        const char *s = e[i]->d_name;
        size_t len = strlen(s);
        snprintf(path, sizeof path, "%s/%s", dir, s);
        if (s[0] != '.' && stat(path, &st) == 0 &&
            (dirs ? S_ISDIR(st.st_mode)
                  : S_ISREG(st.st_mode) && len > 4 && strcasecmp(s + len - 4, ".eml") == 0))
            (*names)[k++] = strdup(s);
        free(e[i]);
    }
    free(e);
    return k;
}

static void free_names(char **names, int n)
{
    while (n > 0) free(names[--n]);
    free(names);
}

static void text(char *field, const char *value)
{
    snprintf(field, TEXT, "%s", value ? value : "");
}

static Mailbox *box(int h)
{
    return h >= 1 && h <= MAX_BOXES ? boxes[h - 1] : NULL;
}

static Folder *folder(int h, int f)
{
    Mailbox *m = box(h);
    return m && f >= 0 && f < m->count ? &m->folders[f] : NULL;
}

/* Adds dir's subfolders, each before its own subfolders. */
static void scan(Mailbox *m, const char *dir, int parent)
{
    char **names;
    int n = entries(dir, 1, &names);
    for (int i = 0; i < n; i++) {
        Folder *f;
        m->folders = realloc(m->folders, sizeof(Folder) * (m->count + 1));
        f = &m->folders[m->count++];
        f->path = malloc(strlen(dir) + strlen(names[i]) + 2);
        sprintf(f->path, "%s/%s", dir, names[i]);
        f->parent = parent;
        scan(m, f->path, m->count);
    }
    if (n >= 0) free_names(names, n);
}

static int mail_count(Folder *d)
{
    char **names;
    int n = d ? entries(d->path, 0, &names) : -1;
    if (n >= 0) free_names(names, n);
    return n;
}

/* Writes the path of message i of folder f; 0 when there is no such message. */
static int mail_path(int h, int f, int i, char *path)
{
    Folder *d = folder(h, f);
    char **names;
    int n = d ? entries(d->path, 0, &names) : -1, found = i >= 0 && i < n;
    if (found) snprintf(path, PATH_MAX, "%s/%s", d->path, names[i]);
    if (n >= 0) free_names(names, n);
    return found;
}

static char *read_file(const char *path, long *size)
{
    FILE *f = fopen(path, "rb");
    char *data = NULL;
    long n;
    if (!f) return NULL;
    if (fseek(f, 0, SEEK_END) == 0 && (n = ftell(f)) >= 0 && (data = malloc(n + 1))) {
        rewind(f);
        *size = fread(data, 1, n, f);
        data[*size] = 0;
    }
    fclose(f);
    return data;
}

static int copy_file(const char *from, const char *to)
{
    long n;
    char *data = read_file(from, &n);
    FILE *f;
    int ok;
    if (!data) return -1;
    ok = (f = fopen(to, "wb")) && fwrite(data, 1, n, f) == (size_t)n;
    if (f && fclose(f) != 0) ok = 0;
    free(data);
    return ok ? 0 : -1;
}

/* The value of the header field name, unfolded, or NULL; the header ends at the first empty line. */
static char *header(const char *mail, const char *name)
{
    size_t len = strlen(name);
    const char *s = mail;
    while (*s && *s != '\r' && *s != '\n') {
        if (strncasecmp(s, name, len) == 0 && s[len] == ':') {
            char *value = malloc(strlen(s) + 1), *o = value;
            for (s += len + 1; *s == ' ' || *s == '\t'; s++);
            for (; *s && !(*s == '\n' && s[1] != ' ' && s[1] != '\t'); s++)
                if (*s != '\r' && *s != '\n') *o++ = *s;
            while (o > value && (o[-1] == ' ' || o[-1] == '\t')) o--;
            *o = 0;
            return value;
        }
        s += strcspn(s, "\n");
        if (*s) s++;
    }
    return NULL;
}

/* Adds the text from s to end, without the blanks and quotes around it, to a field, after "; "
   when the field holds some already. */
static void append(char *field, const char *s, const char *end)
{
    size_t used = strlen(field);
    while (s < end && strchr(" \t\"", *s)) s++;
    while (end > s && strchr(" \t\"", end[-1])) end--;
    snprintf(field + used, TEXT - used, "%s%.*s", used ? "; " : "", (int)(end - s), s);
}

/* Splits an address list such as `Ann <a@x>, "Lee, B" <b@x>, c@x` into display names, the
   address standing for a missing name, and addresses. */
static void addresses(const char *s, char *names, char *addrs)
{
    while (s && *s) {
        const char *start, *lt = NULL, *gt = NULL;
        int quoted = 0;
        while (*s == ' ' || *s == '\t' || *s == ',') s++;
        for (start = s; *s && (quoted || *s != ','); s++) {
            if (*s == '"') quoted = !quoted;
            else if (!quoted && *s == '<') lt = s;
            else if (!quoted && *s == '>') gt = s;
        }
        if (s == start) break;
        if (!lt || gt < lt) {
            append(names, start, s);
            append(addrs, start, s);
            continue;
        }
        append(addrs, lt + 1, gt);
        while (lt > start && strchr(" \t\"", lt[-1])) lt--;
        if (lt > start) append(names, start, lt);
        else append(names, lt + 1, gt);
    }
}

/* Every key is refused: the stand-in is never registered. */
int SetRegisterKey(const char *key)
{
    (void)key;
    return -1;
}

int GetAllMailboxes(char *list)
{
    const char *root = getenv("ENGINE_MAILBOXES");
    char base[PATH_MAX], **names;
    int n, count = 0;
    size_t used = 0;
    list[0] = 0;
    if (!root || !realpath(root, base) || (n = entries(base, 1, &names)) < 0) return 0;
    for (int i = 0; i < n; i++) {
        char line[PATH_MAX * 2];
        size_t len = snprintf(line, sizeof line, "%s/%s\r\n", base, names[i]);
        if (strcmp(names[i], "MSOE") != 0 && used + len < TEXT) {
            memcpy(list + used, line, len + 1);
            used += len;
            count++;
        }
    }
    free_names(names, n);
    return count;
}

/* Opened with access 255, exclusively, a mailbox opens no more until that handle is closed. */
int OpenMailboxEx(const char *name, unsigned char access)
{
    const char *root = getenv("ENGINE_MAILBOXES");
    char dir[PATH_MAX];
    struct stat st;
    int h = 1;
    /* Unregistered, only the demo mailbox MSOE opens. */
    if (!root || !name || strcmp(name, "MSOE") != 0) return -1;
    snprintf(dir, sizeof dir, "%s/MSOE", root);
    if (stat(dir, &st) != 0 || !S_ISDIR(st.st_mode)) return -1;
    for (int i = 0; i < MAX_BOXES; i++)
        if (boxes[i] && strcmp(boxes[i]->dir, dir) == 0 && (access == 255 || boxes[i]->exclusive))
            return -1;
    while (h <= MAX_BOXES && boxes[h - 1]) h++;
    if (h > MAX_BOXES) return -1;
    boxes[h - 1] = calloc(1, sizeof(Mailbox));
    boxes[h - 1]->dir = strdup(dir);
    boxes[h - 1]->exclusive = access == 255;
    scan(boxes[h - 1], dir, 0);
    return h;
}

int OpenMailbox(const char *name)
{
    return OpenMailboxEx(name, 0);
}

int CloseMailbox(int h)
{
    Mailbox *m = box(h);
    if (!m) return -1;
    for (int i = 0; i < m->count; i++) free(m->folders[i].path);
    free(m->folders);
    free(m->dir);
    free(m);
    boxes[h - 1] = NULL;
    return 0;
}

int GetFolderCount(int h)
{
    Mailbox *m = box(h);
    return m ? m->count : -1;
}

int GetFolderProp(int h, int f, TFolderProp *prop)
{
    Folder *d = folder(h, f);
    int count = mail_count(d);
    if (count < 0) return -1;
    memset(prop, 0, sizeof *prop);
    text(prop->Name, strrchr(d->path, '/') + 1);
    text(prop->Path, d->path);
    prop->Id = f + 1;
    prop->ParentId = d->parent;
    prop->Index = f;
    prop->MailCount = count;
    return 0;
}

int GetMailCount(int h, int f)
{
    return mail_count(folder(h, f));
}

int GetMailProp(int h, int f, int i, TMailProp *prop)
{
    char path[PATH_MAX], *mail, *from, *to, *subject;
    long size;
    if (!mail_path(h, f, i, path) || !(mail = read_file(path, &size))) return -1;
    from = header(mail, "From");
    to = header(mail, "To");
    subject = header(mail, "Subject");
    memset(prop, 0, sizeof *prop);
    addresses(from, prop->SenderName, prop->SenderAddr);
    addresses(to, prop->RecipientNames, prop->RecipientAddresses);
    text(prop->Subject, subject);
    prop->Size = size;
    free(from);
    free(to);
    free(subject);
    free(mail);
    return 0;
}

int SaveMailToFile(int h, int f, int i, const char *file_name)
{
    char path[PATH_MAX];
    return mail_path(h, f, i, path) && file_name ? copy_file(path, file_name) : -1;
}

int CreateMailFromFile(int h, int f, const char *file_name)
{
    Folder *d = folder(h, f);
    char path[PATH_MAX];
    int n = 1;
    if (!d || !file_name) return -1;
    do snprintf(path, sizeof path, "%s/imported-%d.eml", d->path, n++);
    while (access(path, F_OK) == 0);
    return copy_file(file_name, path);
}
