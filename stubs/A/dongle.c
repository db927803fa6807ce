/*
 * Stand-in for the dongle (加密锁) drivers A0.dll, A1.dll and A.dll, which are a device and
 * Windows DLLs that are not here. Built by gcc into libA0.so, libA1.so and libA.so, which Mono
 * loads for DllImport("A0"/"A1"/"A"). It answers every call as if no key is plugged in:
 * no key found, no user id, no version, no licence, nothing written.
 */
#define NO_KEY (-2)

int G(void *db) { return 0; }                                           /* licensed ration sets */
int M(void *db) { return NO_KEY; }                                      /* key check */
int WriteCount(int i) { return NO_KEY; }
unsigned int H(void) { return 0; }                                      /* hardware id */
int R(void) { return 0; }                                               /* registered version */
int W(void *version) { return 0; }                                      /* false: nothing written */
int T(void *db) { return NO_KEY; }
int U(void) { return 0; }                                               /* user id */
int N(void *db) { return 0; }                                           /* false: no standalone key */
