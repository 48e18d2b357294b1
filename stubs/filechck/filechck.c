/*
 * Stand-in for the licensing engine filechck64.dll that 001_ControlActivation loads through
 * WelrozaLibrary (built with gcc into that file name, next to ControlActivation.exe).
 * It grants no licence: online activation, unlock codes, certificates, returns and exports are
 * refused with the engine's error codes (the CA_CPROT_ERROR_RETURN_CODE_n settings).
 * Installation and computer IDs are computed from this machine (/etc/machine-id and host name);
 * its state (how many times a licence was removed; whether it works with certificates) is kept
 * in the file filechck.state beside this library. It reports no licence, or a removed one after a
 * removal, which gives a proof-of-removal code and a new installation ID.
 */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <libgen.h>
#include <stdio.h>
#include <string.h>
#include <unistd.h>

enum { STATUS_NONE = 0, STATUS_DEACTIVATED = 6 };
enum { ERR_MISSING_PARAMETER = 1, ERR_BAD_UNLOCK_CODE = 3, ERR_HARD_DRIVE_WRITE = 14,
       ERR_INVALID_LICENSE_NUMBER = 20, ERR_UNKNOWN = 30, ERR_INAPPROPRIATE_CALL = 31,
       ERR_LICENSE_NOT_AUTHORIZED = 69 };

typedef struct { int generation; int certificate; } state_t;

static void state_path(char *path, size_t size)
{
    Dl_info info;
    char self[4096] = ".";
    if (dladdr((void *)state_path, &info) && info.dli_fname)
        snprintf(self, sizeof self, "%s", info.dli_fname);
    snprintf(path, size, "%s/filechck.state", dirname(self));
}

/* The state file holds "generation=N certificate=N"; missing values stay 0. */
static state_t load_state(void)
{
    state_t s = { 0, 0 };
    char path[4200];
    state_path(path, sizeof path);
    FILE *f = fopen(path, "r");
    if (f) {
        if (fscanf(f, "generation=%d certificate=%d", &s.generation, &s.certificate) < 0)
            s.generation = 0;
        fclose(f);
    }
    return s;
}

static int save_state(const state_t *s)
{
    char path[4200];
    state_path(path, sizeof path);
    FILE *f = fopen(path, "w");
    if (!f)
        return ERR_HARD_DRIVE_WRITE;
    fprintf(f, "generation=%d certificate=%d\n", s->generation, s->certificate);
    return fclose(f) == 0 ? 0 : ERR_HARD_DRIVE_WRITE;
}

static unsigned long long fnv1a(const char *text, unsigned long long hash)
{
    for (; *text; text++)
        hash = (hash ^ (unsigned char)*text) * 1099511628211ULL;
    return hash;
}

/* This machine: its machine id and host name. */
static unsigned long long machine_hash(void)
{
    char id[128] = "", host[256] = "";
    FILE *f = fopen("/etc/machine-id", "r");
    if (f) {
        if (!fgets(id, sizeof id, f))
            id[0] = 0;
        fclose(f);
    }
    gethostname(host, sizeof host - 1);
    return fnv1a(host, fnv1a(id, 14695981039346656037ULL));
}

static unsigned long long installation_hash(const state_t *s)
{
    char generation[32];
    snprintf(generation, sizeof generation, "#%d", s->generation);
    return fnv1a(generation, machine_hash());
}

static int is_license_number(const char *text)
{
    size_t n = text ? strlen(text) : 0;
    if (n != 15 && n != 18)
        return 0;
    return strspn(text, "0123456789") == n;
}

int AuditLicense(int *period)
{
    *period = 0;
    return load_state().generation > 0 ? STATUS_DEACTIVATED : STATUS_NONE;
}

int DisplayInstallationID(char *id)
{
    state_t s = load_state();
    snprintf(id, 17, "%016llu", installation_hash(&s) % 10000000000000000ULL);
    return 0;
}

int GetComputerID(char *id)
{
    snprintf(id, 11, "%010llu", machine_hash() % 10000000000ULL);
    return 0;
}

int GetHostName(char *name)
{
    return gethostname(name, 255) == 0 ? 0 : ERR_UNKNOWN;
}

int ReturnVersion(void) { return 601; }

int UsesLicenseCertificate(void) { return load_state().certificate; }

int GetActivationMethod(void) { return 0; }

int InternetActivate(const char *license, char *proxy, int port)
{
    (void)proxy; (void)port;
    return is_license_number(license) ? ERR_LICENSE_NOT_AUTHORIZED : ERR_INVALID_LICENSE_NUMBER;
}

int ReturnLicense(const char *license, char *proxy, int port)
{
    (void)proxy; (void)port;
    return is_license_number(license) ? ERR_LICENSE_NOT_AUTHORIZED : ERR_INVALID_LICENSE_NUMBER;
}

int InstallLicense(const char *code)
{
    return code && *code ? ERR_BAD_UNLOCK_CODE : ERR_MISSING_PARAMETER;
}

int ExportLicense(const char *license, char *certificate)
{
    certificate[0] = 0;
    return is_license_number(license) ? ERR_INAPPROPRIATE_CALL : ERR_INVALID_LICENSE_NUMBER;
}

/* The proof-of-removal code is computed from the installation ID it ends; the next one differs. */
int RemoveLicense(char *code)
{
    state_t s = load_state();
    snprintf(code, 13, "%012llu", fnv1a("removed", installation_hash(&s)) % 1000000000000ULL);
    s.generation++;
    return save_state(&s);
}
