/* STAND-IN for Windows' urlmon.dll: CoInternetSetFeatureEnabled (turns off the browser's click
 * sound). The browser engine is the host's; the call succeeds (S_OK) and changes nothing. */
#include <stdint.h>
int CoInternetSetFeatureEnabled(int feature, int flags, int enable) { return 0; }
