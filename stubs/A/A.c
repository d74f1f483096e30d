/* Stand-in for the licence (dongle) client library "A": no licence server is reachable, so every call refuses and writes nothing back. */
#define NO_RUCKEY (-2)

/* Strings come as ANSI char buffers (VB Declare ByRef String); none is read or changed. */
int III(char *servName, char *userName, char *passWord) { return NO_RUCKEY; }
int AAA(int masterAbility, char *loginName, char *itemName, char *dbName, int rationSort, void (*stepIn)(void)) { return NO_RUCKEY; }
double C(char *formula) { return 0; }
int T(char *dbName) { return NO_RUCKEY; }
int M(char *dbName) { return NO_RUCKEY; }
int U(void) { return 0; }
int G(char *dbName) { return NO_RUCKEY; }
void CL(void) { }
