/* Stand-in for the Windows user32.dll calls of the launcher's wait cursor (SystemWaitCursor) and of the contexts' key
   state. There is no system-wide cursor to set here: those calls do nothing and report success. */
int SetSystemCursor(void *hcur, unsigned int id)
{
    return 1;
}

int SystemParametersInfoW(unsigned int uiAction, unsigned int uiParam, void *pvParam, unsigned int fWinIni)
{
    return 1;
}

/* The contexts' tree asks whether a key is down; there is no keyboard state to read here: none is. */
short GetAsyncKeyState(int vKey)
{
    return 0;
}
