/* STAND-IN for the licence dongle's native module libhk_directi.dll. No dongle exists here, so it
 * always refuses: no serial is read, no licence is counted, a licence file is never accepted
 * (-100, "key not found", as the caller knows it). */
#include <stddef.h>
int *verifyProductLicense(int product) { return NULL; }
void *getSerialIdAsString(void) { return NULL; }
int writeFileLicence(const char *file) { return -100; }
int finalize(void) { return 0; }
