/* Stands in for icloud.dll, the licence library. A plain stand-in for a host this machine lacks:
   it always refuses. It sets up fine, but the licence check is negative every time and no time
   remains; nothing (setting, file, date or environment) changes that. */
int InitSA(int flags) { return 0; }
int IsOkay(void) { return -1; }
int TimeRemaining(void) { return 0; }
