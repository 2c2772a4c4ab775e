/* Plain stand-in for the report printer libraries PrnReports_V1.dll and PrnReports_V2.dll
 * (Windows report renderer and printer), declared in 001_RALVOTIA/src/Reportes.vb as
 *   Declare Ansi Function ImprimirRPT(sConecction, sTypeRep, sFormatName, sPrinter, sCopy,
 *                                     sfldnames, sfldvalues, sOperadores, sDevice) As Integer
 * and mapped to libPrnReports.so by a <dllmap> in RALVOTIA.exe.config. It renders nothing:
 * device "PDF" writes a one-page PDF at sPrinter naming the report and its filter;
 * "Screen" and "Printer" append the request to PrnReports.log in the working folder.
 * Returns 1 when done, 0 when the file could not be written or the device is unknown. */
#include <stdio.h>
#include <string.h>
#include <time.h>

/* Appends s to a PDF string literal: escapes ( ) \ and turns UTF-8 Latin-1 letters into single bytes. */
static void pdf_text(char *out, size_t cap, const char *s) {
    size_t n = strlen(out);
    for (; *s && n + 3 < cap; s++) {
        unsigned char c = (unsigned char)*s;
        if ((c == 0xC2 || c == 0xC3) && s[1]) { out[n++] = (char)(((c & 3) << 6) | (s[1] & 0x3F)); s++; continue; }
        if (c == '(' || c == ')' || c == '\\') out[n++] = '\\';
        out[n++] = (char)c;
    }
    out[n] = 0;
}

/* Copies the i-th comma-separated item of list into item, without its quotes. */
static void item_at(const char *list, int i, char *item, size_t cap) {
    size_t n = 0;
    for (; *list && i > 0; list++) if (*list == ',') i--;
    for (; *list && *list != ',' && n + 1 < cap; list++) if (*list != '\'') item[n++] = *list;
    item[n] = 0;
}

static int write_pdf(const char *path, const char *report, const char *names, const char *values, const char *ops) {
    char body[8192] = "", line[1024], name[256], value[256], op[16];
    long off[6];
    int i, len;
    FILE *f;
    strcat(body, "BT /F1 14 Tf 50 780 Td (Reporte: ");
    pdf_text(body, sizeof body - 16, report);
    strcat(body, ") Tj /F1 11 Tf");
    for (i = 0; i < 40; i++) {
        item_at(names, i, name, sizeof name);
        if (!*name) break;
        item_at(values, i, value, sizeof value);
        item_at(ops, i, op, sizeof op);
        snprintf(line, sizeof line, "%s %s %s", name, op, value);
        strcat(body, " 0 -20 Td (");
        pdf_text(body, sizeof body - 16, line);
        strcat(body, ") Tj");
    }
    strcat(body, " ET");
    if (!(f = fopen(path, "wb"))) return 0;
    fputs("%PDF-1.4\n", f);
    off[1] = ftell(f); fputs("1 0 obj << /Type /Catalog /Pages 2 0 R >> endobj\n", f);
    off[2] = ftell(f); fputs("2 0 obj << /Type /Pages /Kids [3 0 R] /Count 1 >> endobj\n", f);
    off[3] = ftell(f); fputs("3 0 obj << /Type /Page /Parent 2 0 R /MediaBox [0 0 612 842] /Resources << /Font << /F1 4 0 R >> >> /Contents 5 0 R >> endobj\n", f);
    off[4] = ftell(f); fputs("4 0 obj << /Type /Font /Subtype /Type1 /BaseFont /Helvetica /Encoding /WinAnsiEncoding >> endobj\n", f);
    off[5] = ftell(f); len = (int)strlen(body);
    fprintf(f, "5 0 obj << /Length %d >> stream\n%s\nendstream endobj\n", len, body);
    long xref = ftell(f);
    fputs("xref\n0 6\n0000000000 65535 f \n", f);
    for (i = 1; i < 6; i++) fprintf(f, "%010ld 00000 n \n", off[i]);
    fprintf(f, "trailer << /Size 6 /Root 1 0 R >>\nstartxref\n%ld\n%%%%EOF\n", xref);
    return fclose(f) == 0;
}

int ImprimirRPT(const char *conn, const char *typeRep, const char *report, const char *printer, const char *copies,
                const char *names, const char *values, const char *ops, const char *device) {
    FILE *f;
    time_t t = time(NULL);
    char stamp[32];
    (void)conn;
    if (strcmp(device, "PDF") == 0) return write_pdf(printer, report, names, values, ops);
    if (strcmp(device, "Screen") != 0 && strcmp(device, "Printer") != 0) return 0;
    if (!(f = fopen("PrnReports.log", "a"))) return 0;
    strftime(stamp, sizeof stamp, "%Y-%m-%d %H:%M:%S", localtime(&t));
    fprintf(f, "%s\t%s\ttipo=%s\treporte=%s\timpresora=%s\tcopias=%s\tcampos=%s\tvalores=%s\toperadores=%s\n",
            stamp, device, typeRep, report, printer, copies, names, values, ops);
    return fclose(f) == 0;
}
