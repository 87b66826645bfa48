/* Cash register stand-in (not the register or its DLL): the entry points of
 * micraecoopenedplu_ex.dll that HandleMicraEcoMax calls. After csInitializeOpenedPLUExt it plays
 * register actions, one a line, from the text file named by MICRA_ACTIONS (micra_actions.txt in
 * the current folder by default), also lines appended later:
 *   scan <barcode> [quantity]   article barcode event; a found article becomes a sale line
 *   void <position>             that line becomes storno
 *   pay <payment type> <amount> a payment of the receipt
 *   close                       receipt written to BUFFER.TXT in the current folder, position
 *                               buffer event, next receipt begins
 *   error <code>                the error callback with that code
 * MICRA_AP sets the AP number, MICRA_RECEIPT the first receipt number (1), MICRA_CLOSURE the
 * daily closure number (1). */
#include <pthread.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <time.h>
#include <unistd.h>

typedef struct {
    uint32_t PLUNumber; char *Name; char *Barcode; uint32_t TaxRate, Department, QAC, Tariff, Price;
    char *BarcodeOfLinkedArticle;
} ArticleData;

typedef struct {
    uint32_t NumberOfPosition, TypeOfPosition; char *QuantityOfSale; char *ValueAfterDiscSurch;
    uint32_t TaxRate; char *ValueBeforeDiscSurch; char *Barcode;
} OnlineBufferItem;

typedef void (*event_cb)(uint32_t type, const char *card, uint32_t card_type, const char *barcode,
                         uint32_t receipt_type, const char *quantity, uint32_t key, uint32_t *card_accepted,
                         uint32_t *found, uint32_t *linked, ArticleData *a1, ArticleData *a2,
                         char **text, uint32_t *beep, uint32_t *show_dialog, char **dialog_line);
typedef void (*error_cb)(uint32_t code);

enum { EVENT_ONLINE_BUFFER = 1, EVENT_POSITION_BUFFER = 2, EVENT_ARTICLE_BARCODE = 4 };
enum { ERR_NOT_CONNECTED = 1, ERR_ALREADY_CONNECTED = 2, MAX_LINES = 100, MAX_PAYMENTS = 16 };

typedef struct { char barcode[64]; uint32_t tax, type; char quantity[32]; char value[32]; } Line;

static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;
static pthread_t player;
static volatile int running;
static event_cb on_event;
static error_cb on_error;
static Line lines[MAX_LINES];
static int line_count;
static struct { int type; long amount; } payments[MAX_PAYMENTS];
static int payment_count;
static long receipt_no, closure_no;

static long env_long(const char *name, long def)
{
    const char *v = getenv(name);
    return v && *v ? atol(v) : def;
}

/* "1,5" or "1.5" in thousandths, whatever the C locale says. */
static long parse_milli(const char *s)
{
    long whole = 0, frac = 0, scale = 1000;
    int neg = *s == '-';
    if (neg) s++;
    for (; *s >= '0' && *s <= '9'; s++) whole = whole * 10 + (*s - '0');
    if (*s == '.' || *s == ',')
        for (s++; *s >= '0' && *s <= '9' && scale > 1; s++) { scale /= 10; frac += (*s - '0') * scale; }
    return (neg ? -1 : 1) * (whole * 1000 + frac);
}

static void format_quantity(char *out, size_t size, long milli, uint32_t decimals)
{
    if (decimals > 3) decimals = 3;
    long div = decimals == 3 ? 1 : decimals == 2 ? 10 : decimals == 1 ? 100 : 1000;
    long v = (milli + div / 2) / div, unit = 1000 / div;
    if (decimals == 0) snprintf(out, size, "%ld", v);
    else snprintf(out, size, "%ld.%0*ld", v / unit, (int)decimals, v % unit);
}

static char *copy_text(const char *s) { return s ? strdup(s) : NULL; }

static void buffer_event(uint32_t type)
{
    ArticleData a1, a2;
    uint32_t zero = 0;
    char *text = NULL, *line = NULL;
    memset(&a1, 0, sizeof a1);
    memset(&a2, 0, sizeof a2);
    on_event(type, "", 0, "", 1, "", 0, &zero, &zero, &zero, &a1, &a2, &text, &zero, &zero, &line);
    free(text); free(line);
}

static void scan(const char *barcode, const char *quantity)
{
    ArticleData a1, a2;
    uint32_t accepted = 0, found = 0, linked = 0, beep = 0, dialog = 0;
    char *text = NULL, *line = NULL;
    memset(&a1, 0, sizeof a1);
    memset(&a2, 0, sizeof a2);
    on_event(EVENT_ARTICLE_BARCODE, "", 0, barcode, 1, quantity, 0, &accepted, &found, &linked, &a1, &a2,
             &text, &beep, &dialog, &line);
    if (found == 1) {
        long milli = parse_milli(quantity);
        pthread_mutex_lock(&lock);
        if (line_count < MAX_LINES) {
            Line *l = &lines[line_count++];
            snprintf(l->barcode, sizeof l->barcode, "%s", a1.Barcode ? a1.Barcode : barcode);
            l->tax = a1.TaxRate;
            l->type = 1;
            format_quantity(l->quantity, sizeof l->quantity, milli, a1.QAC);
            snprintf(l->value, sizeof l->value, "%ld", ((long)a1.Price * milli + 500) / 1000);
        }
        pthread_mutex_unlock(&lock);
    }
    free(a1.Name); free(a1.Barcode); free(a1.BarcodeOfLinkedArticle);
    free(a2.Name); free(a2.Barcode); free(a2.BarcodeOfLinkedArticle);
    free(text); free(line);
    if (found == 1) buffer_event(EVENT_ONLINE_BUFFER);
}


/* BUFFER.TXT: a '#' line, then a tab-separated '$2' line a payment (closure, receipt, payment
 * type, 0, 1 for a negative amount, amount), cash handed back last as a negative type-1 line. */
static void close_receipt(void)
{
    long total = 0, paid = 0;
    pthread_mutex_lock(&lock);
    for (int i = 0; i < line_count; i++) if (lines[i].type == 1) total += atol(lines[i].value);
    if (payment_count == 0) { payments[0].type = 1; payments[0].amount = total; payment_count = 1; }
    FILE *f = fopen("BUFFER.TXT", "a");
    if (f) {
        time_t now = time(NULL);
        char stamp[32];
        strftime(stamp, sizeof stamp, "%Y.%m.%d %H:%M:%S", localtime(&now));
        fprintf(f, "#\t%ld\t%ld\t%s\t%ld\r\n", closure_no, receipt_no, stamp, total);
        for (int i = 0; i < payment_count; i++) {
            paid += payments[i].amount;
            fprintf(f, "$2\t%ld\t%ld\t%d\t0\t%d\t%ld\r\n", closure_no, receipt_no, payments[i].type,
                    payments[i].amount < 0, labs(payments[i].amount));
        }
        if (paid > total) fprintf(f, "$2\t%ld\t%ld\t1\t0\t1\t%ld\r\n", closure_no, receipt_no, paid - total);
        fclose(f);
    }
    pthread_mutex_unlock(&lock);
    buffer_event(EVENT_POSITION_BUFFER);
    pthread_mutex_lock(&lock);
    line_count = payment_count = 0;
    receipt_no++;
    pthread_mutex_unlock(&lock);
}

static void play(char *line)
{
    char word[16] = "", a[64] = "", b[64] = "";
    int n = sscanf(line, "%15s %63s %63s", word, a, b);
    if (n < 1) return;
    if (!strcmp(word, "scan") && n >= 2) scan(a, n >= 3 ? b : "1");
    else if (!strcmp(word, "void") && n >= 2) {
        int pos = atoi(a);
        pthread_mutex_lock(&lock);
        int ok = pos >= 1 && pos <= line_count;
        if (ok) lines[pos - 1].type = 2;
        pthread_mutex_unlock(&lock);
        if (ok) buffer_event(EVENT_ONLINE_BUFFER);
    }
    else if (!strcmp(word, "pay") && n >= 3) {
        pthread_mutex_lock(&lock);
        if (payment_count < MAX_PAYMENTS) {
            payments[payment_count].type = atoi(a);
            payments[payment_count++].amount = atol(b);
        }
        pthread_mutex_unlock(&lock);
    }
    else if (!strcmp(word, "close")) close_receipt();
    else if (!strcmp(word, "error") && n >= 2) on_error((uint32_t)atol(a));
}

static void *player_main(void *arg)
{
    const char *path = getenv("MICRA_ACTIONS");
    char line[512];
    size_t len = 0;
    FILE *f = NULL;
    (void)arg;
    if (!path || !*path) path = "micra_actions.txt";
    while (running) {
        if (!f && !(f = fopen(path, "r"))) { usleep(100000); continue; }
        int c = fgetc(f);
        if (c == EOF) { clearerr(f); usleep(100000); continue; }
        if (c == '\n') {
            line[len] = 0;
            len = 0;
            play(line);
        } else if (c != '\r' && len + 1 < sizeof line) line[len++] = (char)c;
    }
    if (f) fclose(f);
    return NULL;
}

uint32_t csInitializeOpenedPLUExt(void *parameters, event_cb event, error_cb error)
{
    (void)parameters;
    if (running) return ERR_ALREADY_CONNECTED;
    on_event = event;
    on_error = error;
    line_count = payment_count = 0;
    receipt_no = env_long("MICRA_RECEIPT", 1);
    closure_no = env_long("MICRA_CLOSURE", 1);
    running = 1;
    if (pthread_create(&player, NULL, player_main, NULL) != 0) { running = 0; return ERR_NOT_CONNECTED; }
    return 0;
}

uint32_t ReadAPNumber(char **ap)
{
    const char *v = getenv("MICRA_AP");
    if (!running) return ERR_NOT_CONNECTED;
    *ap = copy_text(v && *v ? v : "A29500123");
    return 0;
}

uint32_t ReadOnlineBufferItem(uint32_t n, OnlineBufferItem *item)
{
    pthread_mutex_lock(&lock);
    if (n < (uint32_t)line_count) {
        Line *l = &lines[n];
        item->NumberOfPosition = n + 1;
        item->TypeOfPosition = l->type;
        item->QuantityOfSale = copy_text(l->quantity);
        item->ValueAfterDiscSurch = copy_text(l->value);
        item->ValueBeforeDiscSurch = copy_text(l->value);
        item->TaxRate = l->tax;
        item->Barcode = copy_text(l->barcode);
    } else {
        memset(item, 0, sizeof *item);
    }
    pthread_mutex_unlock(&lock);
    return 0;
}

uint32_t UnInitializeOpenedPLU(void)
{
    if (!running) return ERR_NOT_CONNECTED;
    running = 0;
    if (!pthread_equal(pthread_self(), player)) pthread_join(player, NULL);
    return 0;
}
