/* Stand-in for the Windows user32.dll calls of the launcher's wait cursor (SystemWaitCursor). There is no
   system-wide cursor to set here: both calls do nothing and report success. */
int SetSystemCursor(void *hcur, unsigned int id)
{
    return 1;
}

int SystemParametersInfoW(unsigned int uiAction, unsigned int uiParam, void *pvParam, unsigned int fWinIni)
{
    return 1;
}
