/*
 * Stand-in for Windows' winspool.drv (the print spooler API) under Mono on Linux.
 *
 * Only the entry points impresionTicket.vb declares with DllImport("winspool.Drv"), which
 * RawPrinterHelper.vb reuses: OpenPrinterA, ClosePrinter, StartDocPrinterA (level 1, DOC_INFO_1A),
 * StartPagePrinter, EndPagePrinter, WritePrinter, EndDocPrinter. The printer name is the name of a
 * CUPS queue; OpenPrinterA fails when there is no queue of that name. The bytes written between
 * StartDocPrinterA and EndDocPrinter are kept in memory and EndDocPrinter sends them as ONE CUPS
 * job, titled with pDocName (as Windows, nothing prints before the document ends).
 *
 * How the bytes reach a readable PDF (found by experiment with cups-pdf queues, CUPS 2.4,
 * cups-filters 1.28, ghostscript 10):
 *  - As application/vnd.cups-raw (what "RAW" means to the Windows spooler) cups-pdf hands the bytes
 *    to ghostscript, which does not understand them: the PDF is one blank page.
 *  - As plain "text/plain" CUPS runs texttopdf with CHARSET=utf-8, which embeds a TrueType font
 *    without a ToUnicode map (whatever font is configured): pdftotext reads nonsense.
 *  - As "text/plain;charset=us-ascii" cupsd runs texttopdf with CHARSET=us-ascii, which writes
 *    the text in the standard Courier font: pdftotext reads the lines back. That is what is sent.
 *    texttopdf drops control characters (ESC together with the character after it, so ESC '@'
 *    vanishes; GS, NUL and CR vanish; printable parameters such as the 'V' of GS 'V' stay as text)
 *    and a form feed starts a new page. Of the formats tried, only this one gets text into the PDF.
 *  Bytes below 0x80 are passed unchanged. texttopdf always decodes its input as UTF-8, and a lone
 *  byte 0x80-0xFF swallows the bytes after it (at times the rest of the document), so each such
 *  byte (a Windows-1252 / Latin-1 letter such as 'ñ') is sent as its two-byte UTF-8 form.
 *  Courier's standard encoding has no accented letters: they come out as other
 *  glyphs or nothing. Plain ASCII reads back exactly.
 *  pDatatype and pOutputFile are ignored. Failures return 0 and set errno (SetLastError).
 *
 * Build (one line, see build.sh): gcc -shared -fPIC -O2 -o libwinspool.Drv.so winspool.c -lcups
 * Mono finds it as libwinspool.Drv.so in the program's folder.
 */
#include <cups/cups.h>
#include <errno.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

typedef struct { char *pDocName, *pOutputFile, *pDatatype; } DOC_INFO_1A;

typedef struct {
    char *name, *title;
    int in_doc;
    unsigned char *buf;
    size_t len, cap;
} printer_t;

int OpenPrinterA(const char *name, void **phPrinter, void *pDefault)
{
    cups_dest_t *dest;
    printer_t *p;
    (void)pDefault;
    if (!name || !phPrinter) { errno = EINVAL; return 0; }
    *phPrinter = NULL;
    if (!(dest = cupsGetNamedDest(CUPS_HTTP_DEFAULT, name, NULL))) { errno = ENOENT; return 0; }
    cupsFreeDests(1, dest);
    if (!(p = calloc(1, sizeof *p)) || !(p->name = strdup(name))) { free(p); errno = ENOMEM; return 0; }
    *phPrinter = p;
    return 1;
}

int StartDocPrinterA(printer_t *p, int level, DOC_INFO_1A *di)
{
    if (!p || level != 1 || p->in_doc) { errno = EINVAL; return 0; }
    free(p->title);
    p->title = strdup(di && di->pDocName ? di->pDocName : "Documento");
    p->len = 0;
    p->in_doc = 1;
    return 1; /* Windows returns the job id; any non-zero value means success. */
}

int StartPagePrinter(printer_t *p) { if (!p || !p->in_doc) { errno = EINVAL; return 0; } return 1; }
int EndPagePrinter(printer_t *p)   { if (!p || !p->in_doc) { errno = EINVAL; return 0; } return 1; }

int WritePrinter(printer_t *p, const unsigned char *bytes, int count, int *written)
{
    int i;
    if (written) *written = 0;
    if (!p || !p->in_doc || count < 0 || (count && !bytes)) { errno = EINVAL; return 0; }
    if (p->len + 2 * (size_t)count > p->cap) {
        size_t cap = (p->len + 2 * (size_t)count) * 2 + 256;
        unsigned char *nb = realloc(p->buf, cap);
        if (!nb) { errno = ENOMEM; return 0; }
        p->buf = nb;
        p->cap = cap;
    }
    for (i = 0; i < count; i++) {
        unsigned char c = bytes[i];
        if (c < 0x80) p->buf[p->len++] = c;
        else { p->buf[p->len++] = 0xC0 | (c >> 6); p->buf[p->len++] = 0x80 | (c & 0x3F); }
    }
    if (written) *written = count;
    return 1;
}

int EndDocPrinter(printer_t *p)
{
    char uri[HTTP_MAX_URI], resource[HTTP_MAX_URI];
    ipp_t *req;
    http_status_t st;
    int ok;
    if (!p || !p->in_doc) { errno = EINVAL; return 0; }
    p->in_doc = 0;
    if (!p->len) return 1; /* nothing written: no job, as an empty document prints nothing */
    req = ippNewRequest(IPP_OP_PRINT_JOB);
    httpAssembleURIf(HTTP_URI_CODING_ALL, uri, sizeof uri, "ipp", NULL, "localhost", ippPort(), "/printers/%s", p->name);
    snprintf(resource, sizeof resource, "/printers/%s", p->name);
    ippAddString(req, IPP_TAG_OPERATION, IPP_TAG_URI, "printer-uri", NULL, uri);
    ippAddString(req, IPP_TAG_OPERATION, IPP_TAG_NAME, "requesting-user-name", NULL, cupsUser());
    ippAddString(req, IPP_TAG_OPERATION, IPP_TAG_NAME, "job-name", NULL, p->title);
    ippAddString(req, IPP_TAG_OPERATION, IPP_TAG_MIMETYPE, "document-format", NULL, "text/plain;charset=us-ascii");
    st = cupsSendRequest(CUPS_HTTP_DEFAULT, req, resource, ippLength(req) + p->len);
    if (st == HTTP_STATUS_CONTINUE)
        st = cupsWriteRequestData(CUPS_HTTP_DEFAULT, (const char *)p->buf, p->len);
    ippDelete(cupsGetResponse(CUPS_HTTP_DEFAULT, resource));
    ippDelete(req);
    ok = st == HTTP_STATUS_CONTINUE && cupsLastError() <= IPP_STATUS_OK_CONFLICTING;
    if (!ok) errno = EIO;
    return ok;
}

int ClosePrinter(printer_t *p)
{
    if (!p) { errno = EINVAL; return 0; }
    free(p->name);
    free(p->title);
    free(p->buf);
    free(p);
    return 1;
}
