/* Stand-in for the licence (dongle) client library "A": no licence server is reachable, so every call refuses and writes nothing back. */
#define NO_RUCKEY (-2)

/* The string arguments (the callers' ByRef String) are pointers that are never read or written. */
int III(void *servName, void *userName, void *passWord) { return NO_RUCKEY; }
int AAA(int masterAbility, void *loginName, void *itemName, void *dbName, int rationSort, void *stepIn) { return NO_RUCKEY; }
double C(void *formula) { return 0; }
int T(void *dbName) { return NO_RUCKEY; }
int M(void *dbName) { return NO_RUCKEY; }
int U(void) { return 0; }
int G(void *dbName) { return NO_RUCKEY; }
void CL(void) { }
