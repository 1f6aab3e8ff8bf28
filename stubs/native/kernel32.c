/* Stands in for the global atom table of kernel32.dll. A plain stand-in for a host this machine
   lacks: each added atom gets the next number from 0xC000 on; deleting one always succeeds. */
static int next_atom = 0xC000;

int GlobalAddAtomA(const char *name) { return next_atom++; }
int GlobalDeleteAtom(int atom) { return 0; }
