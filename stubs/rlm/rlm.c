/* Stand-in for the Reprise RLM client library (rlm_* entry points that
 * SolbeLia.Security.RepriseImplementation declares in RLM and RlmExtra).
 * No licence server and no licence key: every check-out, activation, roam,
 * revocation and refresh is refused with an error status; the product list
 * is empty; rlm_hostid returns this machine's id. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

#define RLM_EL_NOPRODUCT (-1)
#define RLM_ACT_REFUSED (-1001)

typedef struct { int stat; } rlm_stub_handle;
typedef struct { int stat; } rlm_stub_license;

void *rlm_init(const char *license_dir, const char *app_dir, const char *license)
{
    rlm_stub_handle *h = calloc(1, sizeof(rlm_stub_handle));
    return h;
}

int rlm_close(void *handle) { free(handle); return 0; }

int rlm_putenv(const char *setting) { return 0; }

void *rlm_checkout(void *handle, const char *product, const char *version, int count)
{
    rlm_stub_license *lic = calloc(1, sizeof(rlm_stub_license));
    if (lic) lic->stat = RLM_EL_NOPRODUCT;
    return lic;
}

int rlm_license_stat(void *license)
{
    return license ? ((rlm_stub_license *)license)->stat : RLM_EL_NOPRODUCT;
}

int rlm_checkin(void *license) { free(license); return 0; }

int rlm_license_roaming(void *license) { return 0; }
const char *rlm_license_server(void *license) { return NULL; }
const char *rlm_license_ver(void *license) { return ""; }
const char *rlm_license_exp(void *license) { return ""; }
const char *rlm_license_options(void *license) { return ""; }

char *rlm_errstring_num(int stat, char *buffer)
{
    snprintf(buffer, 256, "Request refused by the RLM stand-in (status %d).", stat);
    return buffer;
}

void *rlm_act_new_handle(void *handle) { return calloc(1, sizeof(int)); }
int rlm_act_set_handle(void *act_handle, int option, void *value) { return 0; }
int rlm_act_destroy_handle(void *act_handle) { free(act_handle); return 0; }

int rlm_activate(void *handle, const char *url, const char *key, int count, char *license, void *act_handle)
{
    return RLM_ACT_REFUSED;
}

int rlm_act_revoke(void *handle, const char *url, const char *product)
{
    return RLM_ACT_REFUSED;
}

typedef void (*rlm_refresh_callback)(const char *license_file, const char *license, int status);
typedef void (*rlm_heartbeat_callback)(void *handle, void *license, int status);

/* Nothing is activated here, so there is nothing to refresh: a positive count. */
int rlm_act_refresh(void *handle, const char *isv, rlm_refresh_callback callback) { return 1; }

/* No licence is ever checked out, so the heartbeat has no licence to report on. */
int rlm_auto_hb(void *handle, int interval, int notify_started, rlm_heartbeat_callback callback) { return 0; }

void *rlm_products(void *handle, const char *product, const char *version) { return NULL; }
int rlm_product_first(void *products) { return -1; }
int rlm_product_next(void *products) { return -1; }
const char *rlm_product_name(void *products) { return ""; }
const char *rlm_product_ver(void *products) { return ""; }
const char *rlm_product_exp(void *products) { return ""; }
int rlm_product_count(void *products) { return 0; }
int rlm_product_current_inuse(void *products) { return 0; }
void rlm_products_free(void *products) { }

/* This machine's id, from /etc/machine-id, for every host id type. */
char *rlm_hostid(void *handle, int type, char *hostid)
{
    FILE *f = fopen("/etc/machine-id", "r");
    hostid[0] = '\0';
    if (f) {
        if (fgets(hostid, 77, f) == NULL) hostid[0] = '\0';
        fclose(f);
    }
    hostid[strcspn(hostid, "\r\n")] = '\0';
    if (hostid[0] == '\0') strcpy(hostid, "invalid");
    return hostid;
}
