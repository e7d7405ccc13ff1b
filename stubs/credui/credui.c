/* Stand-in for Windows' credui.dll (the credential prompt), which can't be had off Windows.
   Only the two calls Valvato.Core.Net makes: no prompt is shown and no credential is stored. */
#include <stdint.h>
#define ERROR_CANCELLED 1223
/* CredUIConfirmCredentialsW: nothing was stored, so there is nothing to confirm. */
int CredUIConfirmCredentialsW(const void *target, int confirm) { return 0; }
/* CredUIPromptForCredentialsA (Net declares the prompt Ansi): no user to ask; answers as if the prompt was cancelled. */
int CredUIPromptForCredentialsA(void *info, const void *target, void *reserved, int error,
    void *user, int maxUser, void *password, int maxPassword, int *save, int flags) { return ERROR_CANCELLED; }
