/* Stand-in for the Windows DLL comctl32.dll: TaskDialog without a window. The dialog's title,
 * heading and content go to standard error, and the pressed button is read from standard input:
 * a line starting with y is Yes, n is No, anything else (or none) the first button offered. */
#include <stdint.h>
#include <stdio.h>

#define TDCBF_OK_BUTTON 0x01
#define TDCBF_YES_BUTTON 0x02
#define TDCBF_NO_BUTTON 0x04
#define TDCBF_CANCEL_BUTTON 0x08
#define TDCBF_RETRY_BUTTON 0x10
#define TDCBF_CLOSE_BUTTON 0x20
#define IDOK 1
#define IDCANCEL 2
#define IDRETRY 4
#define IDYES 6
#define IDNO 7
#define IDCLOSE 8

static int first_offered(int buttons)
{
    static const int flags[] = {TDCBF_OK_BUTTON, TDCBF_YES_BUTTON, TDCBF_NO_BUTTON,
                                TDCBF_CANCEL_BUTTON, TDCBF_RETRY_BUTTON, TDCBF_CLOSE_BUTTON};
    static const int ids[] = {IDOK, IDYES, IDNO, IDCANCEL, IDRETRY, IDCLOSE};
    for (int i = 0; i < 6; i++)
        if (buttons & flags[i]) return ids[i];
    return IDOK;
}

/* The project declares it with Declare Unicode, whose ByVal strings Mono hands over as
 * null-terminated UTF-8 strings. */
int TaskDialog(void *hWndParent, int32_t hInstance, const char *pszWindowTitle,
               const char *pszMainInstruction, const char *pszContent,
               int32_t dwCommonButtons, uint32_t pszIcon, int32_t *pnButton)
{
    char line[256];
    int pressed;

    (void)hWndParent; (void)hInstance; (void)pszIcon;
    fprintf(stderr, "%s\n%s\n%s\n", pszWindowTitle ? pszWindowTitle : "",
            pszMainInstruction ? pszMainInstruction : "", pszContent ? pszContent : "");
    fflush(stderr);
    pressed = first_offered(dwCommonButtons);
    if (fgets(line, sizeof line, stdin)) {
        if (line[0] == 'y' || line[0] == 'Y') pressed = IDYES;
        else if (line[0] == 'n' || line[0] == 'N') pressed = IDNO;
    }
    if (pnButton) *pnButton = pressed;
    return 0;
}
