/*
 * Stand-in for OMRAPI.dll, the mark reader's native library, which cannot be had here.
 * It is no device: it feeds the sheets of the folder named by SHEET_HOPPER (one *.txt file a
 * sheet, in name order; the format is in README.md) and answers the calls that OMRAPI_Sample
 * makes, with the signatures that Omrapi.vb declares. OMR_UNITS names the units present
 * (back, barcode, printer; all three when unset). Built by gcc into libOMRAPI.so.
 */
#include <dirent.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

#define SR_SUCCESS 0
#define SR_UNSUCCESSFUL 1
#define SR_DISCONNECTED 2
#define SR_WRONG_PARAMETER 3
#define SR_ERROR_STATUS_Q1 0x40110000u /* hopper empty */
#define SR_COL_MAX 48
#define SR_ROW_MAX 155
#define SR_ID_LENGTH_MAX 20
#define SR_PRINT_BUFFER_LENGTH_MAX 42
#define SR_BARCODE_NUMBER_MAX 10
#define BARCODE_TEXT_MAX 256

typedef struct { int type, rows, columns; } OMR_MARK_INFO;
typedef struct { int unread, read; } OMR_BARCODE_AREA;

static struct {
    char name[256];
    int rows[2], columns[2];
    unsigned char marks[2][SR_ROW_MAX * SR_COL_MAX];
    int barcodes;
    unsigned char barcode_type[SR_BARCODE_NUMBER_MAX];
    char barcode_text[SR_BARCODE_NUMBER_MAX][BARCODE_TEXT_MAX + 1];
} sheet;

static unsigned int last_error;
static int opened, sheet_count, next_sheet;
static char hopper[4096];
static struct dirent **sheet_names;

/* Settings, at starting values within the ranges that Omrapi.vb names. */
static int columns_to_read = SR_COL_MAX, reading_method = 1, multiple_value = 1, back_sensor = 1;
static int thickness = 0, skew_col = 1, skew_level = 1, panel = 1, buzzer_volume = 1, buzzer_tone = 1;
static unsigned int warning_config = 0, barcode_read_type = 0xFF, print_position = 0, print_angle = 1;
static int barcode_unit = 0, barcode_areas = 0, printer_unit = 0, print_mode = 1, font_size = 32, font_pitch = 8;
static int print_order[3] = {1, 2, 3}, check_digit[8];
static unsigned int barcode_option[8];
static unsigned char id[SR_ID_LENGTH_MAX];
static char print_string[3][SR_PRINT_BUFFER_LENGTH_MAX + 1];

static int ready(void) { last_error = opened ? SR_SUCCESS : SR_DISCONNECTED; return opened; }
static int fail(unsigned int status) { last_error = status; return 0; }
static int has_unit(const char *unit) { const char *units = getenv("OMR_UNITS"); return !units || strstr(units, unit); }
static int is_sheet(const struct dirent *e) { size_t n = strlen(e->d_name); return n > 4 && !strcmp(e->d_name + n - 4, ".txt"); }

static void free_names(void)
{
    while (sheet_count > 0) free(sheet_names[--sheet_count]);
    free(sheet_names);
    sheet_names = NULL;
}

/* Reads one sheet file: "F v,v,..." front row, "B v,v,..." back row, "C t,text" barcode. */
static int read_sheet(const char *name)
{
    char path[4400], line[4096], *p, *end;
    FILE *f;
    memset(&sheet, 0, sizeof sheet);
    snprintf(path, sizeof path, "%s/%s", hopper, name);
    if (!(f = fopen(path, "r"))) return 0;
    snprintf(sheet.name, sizeof sheet.name, "%s", name);
    while (fgets(line, sizeof line, f)) {
        line[strcspn(line, "\r\n")] = 0;
        if ((line[0] == 'F' || line[0] == 'B') && line[1] == ' ') {
            int side = line[0] == 'B', c = 0;
            if (sheet.rows[side] == SR_ROW_MAX) continue;
            for (p = line + 2; c < SR_COL_MAX; p = end + 1) {
                long v = strtol(p, &end, 10);
                if (end == p) break;
                sheet.marks[side][sheet.rows[side] * SR_COL_MAX + c++] = (unsigned char)v;
                if (*end != ',') break;
            }
            if (c > sheet.columns[side]) sheet.columns[side] = c;
            sheet.rows[side]++;
        } else if (line[0] == 'C' && line[1] == ' ' && line[2] && line[3] == ',' && sheet.barcodes < SR_BARCODE_NUMBER_MAX) {
            sheet.barcode_type[sheet.barcodes] = (unsigned char)line[2];
            snprintf(sheet.barcode_text[sheet.barcodes++], BARCODE_TEXT_MAX + 1, "%s", line + 4);
        }
    }
    fclose(f);
    return 1;
}

unsigned int OMR_OpenDeviceUSB(void)
{
    const char *dir = getenv("SHEET_HOPPER");
    free_names();
    memset(&sheet, 0, sizeof sheet);
    sheet_count = dir ? scandir(dir, &sheet_names, is_sheet, alphasort) : -1;
    if (sheet_count < 0) {
        sheet_count = 0;
        return last_error = SR_DISCONNECTED;
    }
    snprintf(hopper, sizeof hopper, "%s", dir);
    next_sheet = 0;
    opened = 1;
    return last_error = SR_SUCCESS;
}

unsigned int OMR_CloseDevice(void)
{
    if (!ready()) return last_error;
    free_names();
    opened = 0;
    return SR_SUCCESS;
}

unsigned int OMR_GetLastError(void) { return last_error; }
int OMR_InitialSetting(void) { return ready(); }

unsigned int OMR_GetDeviceInfo(void)
{
    if (!ready()) return 0xFFFFFFFFu;
    return (has_unit("back") ? 0x10000u : 0) | (has_unit("barcode") ? 0x100000u : 0) | (has_unit("printer") ? 0x1000000u : 0);
}

int OMR_GetNumberOfColumnsToRead(void) { return ready() ? columns_to_read : 0; }
int OMR_SetNumberOfColumnsToRead(int columns) { if (ready()) columns_to_read = columns; return opened; }

int OMR_GetReadingMethod(int *method, int *multiple)
{
    if (ready()) { *method = reading_method; *multiple = multiple_value; }
    return opened;
}

int OMR_SetReadingMethod(int method, int multiple)
{
    if (ready()) { reading_method = method; multiple_value = multiple; }
    return opened;
}

int OMR_SetBackSensorUnit(int directive) { if (ready()) back_sensor = directive; return opened; }
int OMR_GetSheetThickness(void) { return ready() ? thickness : -1; }
int OMR_SetSheetThickness(int value) { if (ready()) thickness = value; return opened; }

int OMR_GetWarningError(unsigned int *config, int *col, int *level)
{
    if (ready()) { *config = warning_config; *col = skew_col; *level = skew_level; }
    return opened;
}

int OMR_SetWarningError(unsigned int config, int col, int level)
{
    if (ready()) { warning_config = config; skew_col = col; skew_level = level; }
    return opened;
}

int OMR_GetPanelConfig(void) { return ready() ? panel : 0; }
int OMR_SetPanelConfig(int enable) { if (ready()) panel = enable; return opened; }

int OMR_GetBuzzerConfig(int *volume, int *tone)
{
    if (ready()) { *volume = buzzer_volume; *tone = buzzer_tone; }
    return opened;
}

int OMR_SetBuzzerConfig(int volume, int tone)
{
    if (ready()) { buzzer_volume = volume; buzzer_tone = tone; }
    return opened;
}

int OMR_GetID(unsigned char *buffer) { if (ready()) memcpy(buffer, id, sizeof id); return opened; }
int OMR_SetID(const unsigned char *buffer) { if (ready()) memcpy(id, buffer, sizeof id); return opened; }

int OMR_SetBarcodeReaderUnit(int directive) { if (ready()) barcode_unit = directive; return opened; }

/* Takes the SR_BARCODE_NUMBER_MAX areas of the caller's array; an area of zeros is not set. */
int OMR_SetBarCodeArea(const OMR_BARCODE_AREA *areas)
{
    int i;
    if (!ready()) return 0;
    for (barcode_areas = i = 0; i < SR_BARCODE_NUMBER_MAX; i++)
        if (areas[i].unread || areas[i].read) barcode_areas++;
    return 1;
}

int OMR_SetBarCodeReadType(unsigned int type) { if (ready()) barcode_read_type = type; return opened; }

int OMR_SetBarCodeCheckDigit(char type, int cd)
{
    if (!ready()) return 0;
    if (type < 'a' || type > 'h') return fail(SR_WRONG_PARAMETER);
    check_digit[type - 'a'] = cd;
    return 1;
}

int OMR_SetBarCodeOption(char type, unsigned int option)
{
    if (!ready()) return 0;
    if (type < 'a' || type > 'h') return fail(SR_WRONG_PARAMETER);
    barcode_option[type - 'a'] = option;
    return 1;
}

int OMR_SetPrinterUnit(int directive) { if (ready()) printer_unit = directive; return opened; }
int OMR_SetPrintMode(int mode) { if (ready()) print_mode = mode; return opened; }
int OMR_SetPrintPosition(unsigned int position) { if (ready()) print_position = position; return opened; }
int OMR_SetPrintAngle(unsigned int angle) { if (ready()) print_angle = angle; return opened; }
int OMR_SetPrintFontSize(int size) { if (ready()) font_size = size; return opened; }
int OMR_SetPrintFontPitch(int pitch) { if (ready()) font_pitch = pitch; return opened; }

int OMR_SetPrintString(int buffer, const char *text)
{
    if (!ready()) return 0;
    if (buffer < 1 || buffer > 3) return fail(SR_WRONG_PARAMETER);
    snprintf(print_string[buffer - 1], sizeof print_string[0], "%s", text);
    return 1;
}

int OMR_SetPrintOrder(int first, int second, int third)
{
    if (ready()) { print_order[0] = first; print_order[1] = second; print_order[2] = third; }
    return opened;
}

/* Feeds the next sheet; with the printer on, prints the strings in the set order on it. */
int OMR_FeedSheet(void)
{
    int i;
    if (!ready()) return 0;
    memset(&sheet, 0, sizeof sheet);
    if (next_sheet >= sheet_count) return fail(SR_ERROR_STATUS_Q1);
    if (!read_sheet(sheet_names[next_sheet++]->d_name)) return fail(SR_UNSUCCESSFUL);
    if (printer_unit && has_unit("printer")) {
        printf("print %s: ", sheet.name);
        for (i = 0; i < 3; i++)
            if (print_order[i] >= 1 && print_order[i] <= 3) printf("%s", print_string[print_order[i] - 1]);
        printf("\n");
        fflush(stdout);
    }
    return 1;
}

/* Copies the fed sheet's rows of one side, no more than info says the buffer holds; returns the status. */
int OMR_GetMarks(int page, OMR_MARK_INFO *info, unsigned char *marks)
{
    int r, rows, columns;
    if (!ready()) return SR_DISCONNECTED;
    if (page < 0 || page > 1) return last_error = SR_WRONG_PARAMETER;
    rows = sheet.rows[page] < info->rows ? sheet.rows[page] : info->rows;
    columns = sheet.columns[page] < info->columns ? sheet.columns[page] : info->columns;
    for (r = 0; r < rows; r++) memcpy(marks + r * columns, sheet.marks[page] + r * SR_COL_MAX, columns);
    info->type = 16;
    info->rows = rows;
    info->columns = columns;
    return SR_SUCCESS;
}

int OMR_GetBarcodeInfo(int *read_count, int *setting_count)
{
    if (!ready()) return 0;
    *read_count = barcode_unit ? sheet.barcodes : 0;
    *setting_count = barcode_areas;
    return 1;
}

int OMR_GetBarcodeData(int index, unsigned char *type, int *length, unsigned char *data)
{
    int n;
    if (!ready()) return 0;
    if (!barcode_unit || index < 1 || index > sheet.barcodes) return fail(SR_WRONG_PARAMETER);
    n = (int)strlen(sheet.barcode_text[index - 1]);
    if (n > *length) n = *length;
    memcpy(data, sheet.barcode_text[index - 1], n);
    *type = sheet.barcode_type[index - 1];
    *length = n;
    return 1;
}
